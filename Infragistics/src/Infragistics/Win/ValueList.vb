#Region "Namespaces"
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Collections
Imports System.Globalization
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports Infragistics.Win
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports System.ComponentModel.Design.Serialization
Imports System.ComponentModel.Design
Imports System.Security.Permissions
#End Region

Namespace Infragistics.Win

	#Region "ValueList"
	''' <devdoc>
	''' <para> Refer <see cref="EmbeddableEditorBase"/> for a description of a value list. ValueList class documents its specialities that are different from a generic ValueList.
	''' </para>
	'''	<para>
	''' Tree parentage: ValuesCollection --> ValueList --> ValueListItemCollection --> ValueListItem
	'''	</para>
	''' </devdoc>
	<Serializable(), TypeConverter(GetType(ValueList.ValueListTypeConverter))> _
	Public Class ValueList
		Inherits KeyedSubObjectBase
		Implements ISerializable, IValueList, IDeserializationCallback

		''' <summary>
		''' Defines whether image should be scaled if its size is more than the ItemDisplayStyle.Size
		''' </summary>
		Private Const ScaleItemImageDefault As ScaleImage = ScaleImage.OnlyWhenNeeded

		''' <summary>
		''' Indiactes whether the list of items is sorted
		''' </summary>
		Private _sortStyle As ValueListSortStyle
		''' <summary>
		''' Determines how the items are displayed.
		''' </summary>
		Private _displayStyle As ValueListDisplayStyle

		''' <summary>
		''' List of available values
		''' </summary>
		Private _valueListItems As ValueListItemsCollection

		''' <summary>
		''' This is the width of the longest string, equals -1 when
		''' LoadCombo is not called.
		''' </summary>
		Friend longestItemWidth As Integer

		''' <summary>
		''' Event triggered when a cell or row tries to display the text of a
		''' ValueList bound cell.
		''' </summary>
		Public Event DrawValueListItem As DrawValueListItemEventHandler

		''' <summary>
		''' Triggered as a result of changes to the ValueList. This will include
		''' changes to the contents of the list and changes to the attributes of 
		''' the ValueList that would have a visual effect (e.g., DisplayStyle,
		''' Sort).
		''' </summary>
		Public Event ListChanged As ValueListChangedEventHandler

		''' <summary>
		''' Event is fired to get at the the size of images for the ValueList
		''' items.
		''' </summary>
		Public Event MeasureValueListItem As MeasureValueListItemEventHandler

		''' <summary>
		''' Event is fired to when ValueList Items collection is initialized
		''' </summary>
		Friend Event InitializeValueListItems As EventHandler

		''' <summary>
		''' AppearanceHolder for the object.
		''' </summary>
		Private appearanceHolder As AppearanceHolder = Nothing
		Private _contentsVersion As Integer = 0

		''' <summary>
		''' Owner associated with this object. Can be null.
		''' </summary>
		Private _owner As IValueListOwner = Nothing

		''' <summary>
		''' ComboBox control used for display purposes.
		''' </summary>
		Private _dropDown As ValueListDropDown = Nothing

		''' <summary>
		''' Collection of appearances coming from GridLayout
		''' </summary>
		Private _appearances As AppearancesCollection = Nothing

		''' <summary>
		''' reference to DrawString dialog
		''' </summary>
		Private _drawString As IDrawString = Nothing

		Private _itemHeight As Integer = -1

		''' <summary>
		''' Id for Serialization
		''' </summary>
		Private _internalID As Integer = 0

		''' <summary>
		''' When displaying in a dropdown, this represents its width in pixels.
		''' </summary>
		Private _dropdownListWidth As Integer = ValueList.defaultDropDownListWidth

		''' <summary>
		''' When displaying in a dropdown, this indicates to which edge of the associated
		''' cell or cell its dropdown will be right or left aligned.
		''' </summary>
		Private _dropdownListAlignment As DropDownListAlignment = ValueList.defaultDropDownListAlignment

		''' <summary>
		''' When displaying in a dropdown, this represents the maximum number of items
		''' that will be visible before it scrollbars appear.
		''' </summary>
		Private _maxDropDownItems As Integer = ValueList.defaultMaxDropDownItems

		''' <summary>
		''' When displaying in a dropdown, this represents the minimum size of the dropdown list in pixels.
		''' </summary>
		Private _dropdownListMinWidth As Integer = 0

		''' <summary>
		''' Interface through which MRU values are drawn
		''' </summary>
		Private _mruListProvider As IMRUListProvider = Nothing

		''' <summary>
		''' Holds the Combo/List Box's Draw Mode
		''' </summary>
		Private _drawMode As System.Windows.Forms.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable

		''' <summary>
		''' Holds the Combo/List Box's Format String property
		''' </summary>
		Private _formatString As String = Nothing

		''' <summary>
		''' Holds the Combo/List Box's Format Provider
		''' </summary>
		Private _formatProvider As IFormatProvider = Nothing

		''' <summary>
		''' Whether any items use images
		''' </summary>
		Private _itemHasImages As Boolean = False

		''' <summary>
		''' BaseFont specified on the control on which this appearance is applied.
		''' </summary>
		Private baseFont As Font = Nothing

		''' <summary>
		''' Tracks currently used custom font
		''' </summary>
		Private customFont As Font = Nothing

		''' <summary>
		''' When dropdown is created or when Items property is initialized within dropdown
		''' then this function determines whether LoadCombo function should be called
		''' </summary>
		Friend forceLoadComboFlag As Boolean = True

		''' <summary>
		''' Get set to true when item is added, removed
		''' </summary>
		Friend recalcItemHasImages As Boolean = False

		''' <summary>
		''' Set to true when we are clearing the selected item in the dropdown
		''' </summary>
		Friend isClearingSelectedItem As Boolean = False

		''' <summary>
		''' Stores the owner control associated with this ValueList
		''' </summary>
		Private lastOwner As Control = Nothing

		''' <summary>
		''' Stores the handle of the owner control associated with this ValueList
		''' </summary>
		Private lastOwnerHandle As System.IntPtr = IntPtr.Zero

		''' <summary>
		''' Specifies how images should be scaled when their size is bigger than ItemDisplayStyle.ImageSize
		''' </summary>
		Private _scaleItemImage As ScaleImage = ScaleItemImageDefault


		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="appearances">Collection of appearances coming from the GridLayout object that the value list will be associated with.</param>
		''' <param name="key">Key of the ValueList object.</param>
		Friend Sub New( appearances As AppearancesCollection, _
				    key As String)
			MyBase.New(key)

			Me._appearances = appearances

			Me.Reset()
		End Sub

		''' <summary>
		''' Public constructor that results in an orphaned ValueList.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never), Browsable(False)>  _
		Public Sub New()
			Me.Reset()

			Me._appearances = Nothing
			
		End Sub

		''' <summary>
		''' Public constructor, provided only for serialization. It doesn't do the
		''' AddRef on the child appearances (since that would assume the raw 
		''' reference could be AddRef'd).
		''' </summary>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>  _
		Public Sub New(id As Integer)
			Me.Reset()

			' We loose ref on the appearance here... Fine...
			'
			Me._internalID = id
			Me._appearances = Nothing
		End Sub


		''' <summary>
		''' Constructor called during Deserialization.
		''' </summary>
		''' <param name="info">SerializationInfo</param>
		''' <param name="context">StreamingContext</param>
		Protected Sub New(info As SerializationInfo, context As StreamingContext)
			' These match the field initializers, so a deserialized list starts from the same
			' defaults as one built in code. Any entry missing from the stream leaves its value
			' here.
			Me.appearanceHolder = Nothing
			Me._contentsVersion = 0
			Me._owner = Nothing
			Me._dropDown = Nothing
			Me._appearances = Nothing
			Me._drawString = Nothing
			Me._itemHeight = -1
			Me._internalID = 0
			Me._dropdownListWidth = ValueList.defaultDropDownListWidth
			Me._dropdownListAlignment = ValueList.defaultDropDownListAlignment
			Me._maxDropDownItems = ValueList.defaultMaxDropDownItems
			Me._dropdownListMinWidth = 0
			Me._mruListProvider = Nothing
			Me._drawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
			Me._formatString = Nothing
			Me._formatProvider = Nothing
			Me._itemHasImages = False
			Me.baseFont = Nothing
			Me.customFont = Nothing
			Me.forceLoadComboFlag = True
			Me.recalcItemHasImages = False
			Me.isClearingSelectedItem = False
			Me.lastOwner = Nothing
			Me.lastOwnerHandle = IntPtr.Zero
			Me._scaleItemImage = ValueList.ScaleItemImageDefault

			Me.Reset()

			' We loose ref on the appearance here... Fine...
			'
			Me._appearances = Nothing

			Dim entry As SerializationEntry
			Dim infoEnum As SerializationInfoEnumerator = info.GetEnumerator()
			While infoEnum.MoveNext()
				entry = infoEnum.Current

				' Entry names must match those written by GetObjectData. Unknown names are
				' skipped.
				Select Case entry.Name

					Case "Appearance"
						Me.appearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.appearanceHolder), AppearanceHolder)
						Continue While

					Case "DisplayStyle"
						Me._displayStyle = DirectCast(Utils.DeserializeProperty(entry, GetType(ValueListDisplayStyle), Me._displayStyle), ValueListDisplayStyle)
						Continue While

					Case "Key"
						Me.Key = DirectCast(Utils.DeserializeProperty(entry, GetType(String), Me.Key), String)
						Continue While

					Case TagSerializationName
						Me.DeserializeTag(entry)
						Continue While


					Case "SortStyle"
						Me._sortStyle = DirectCast(Utils.DeserializeProperty(entry, GetType(ValueListSortStyle), Me._sortStyle), ValueListSortStyle)
						Continue While

					Case "Items"
						' The collection is assigned directly, without hooking its change event.
						' That happens in OnDeserialization.
						Me._valueListItems = DirectCast(Utils.DeserializeProperty(entry, GetType(ValueListItemsCollection), Me._valueListItems), ValueListItemsCollection)
						Continue While

					Case "Id"
						Me._internalID = DirectCast(Utils.DeserializeProperty(entry, GetType(System.Int32), Me._internalID), Int32)
						Continue While


					Case "DropDownListAlignment"
						Me._dropdownListAlignment = DirectCast(Utils.DeserializeProperty(entry, GetType(DropDownListAlignment), Me._dropdownListAlignment), DropDownListAlignment)
						Continue While

					Case "DropDownListWidth"
						Me._dropdownListWidth = DirectCast(Utils.DeserializeProperty(entry, GetType(Int32), Me._dropdownListWidth), Int32)
						Continue While

					Case "MaxDropDownItems"
						Me._maxDropDownItems = DirectCast(Utils.DeserializeProperty(entry, GetType(Int32), Me._maxDropDownItems), Int32)
						Continue While

					Case "DropDownListMinWidth"
						Me._dropdownListMinWidth = DirectCast(Utils.DeserializeProperty(entry, GetType(Int32), Me._dropdownListMinWidth), Int32)
						Continue While


				End Select
			End While

		End Sub

		''' <summary>
		''' Returns a string that represents this object
		''' </summary>
		''' <returns></returns>
		Public Overrides Function ToString() As String

			' If the key has been set, return it. Otherwise, return the
			' collection index.
			'
			If Not (Me.Key Is Nothing) AndAlso Key.Length > 0 Then
				' A key takes precedence. Otherwise the position in the owning collection is used,
				' and the type name is the last fallback.
				Return Me.Key
			End If

			If Not (Me.PrimaryCollection Is Nothing) Then
				Return SR.GetString("LE_ArgumentNullException_128") + Me.PrimaryCollection.IndexOf(Me).ToString()
			End If

			Return Me.GetType().Name

		End Function

		''' <summary>
		''' Called when one of our subobjects has a property change. Handles
		''' any aggregation and passes the notification (with its source info).
		''' </summary>
		''' <param name="propChange">PropChangeInfo indicating the specific change.</param>
		Protected Overrides Sub OnSubObjectPropChanged(propChange As PropChangeInfo)
			Dim appearance As Appearance = Nothing
			' The field is tested rather than the DropDown property, so a font change does not
			' create the drop-down. Only FontData changes reach SetDropDownFont.
			If Not (Me._dropDown Is Nothing) AndAlso TypeOf propChange.PropId Is AppearancePropIds AndAlso DirectCast(propChange.PropId, AppearancePropIds) = AppearancePropIds.FontData Then
				appearance = TryCast(propChange.Source, Appearance)

				If Not (appearance Is Nothing) Then
					Dim data As AppearanceData = appearance.Data
					Me.SetDropDownFont(data)
				End If
			End If

			' Any change on the list's own appearance bumps the version. An items-collection
			' change bumps it only for Add, Remove, Clear and Value.
			If Me.HasAppearance AndAlso Me.appearanceHolder.RootAppearance Is propChange.Source Then
				Me.NotifyPropChange(ValueListPropIds.Appearance, propChange)

				Me.BumpContentsVersion()
			ElseIf Not (Me._valueListItems Is Nothing) AndAlso Me._valueListItems Is propChange.Source Then
				If TypeOf propChange.PropId Is ValueListPropIds Then
					' Only changes to the list contents bump the contents version.
					'
					Select Case DirectCast(propChange.PropId, ValueListPropIds)
						Case ValueListPropIds.Add, ValueListPropIds.Remove, ValueListPropIds.Clear, ValueListPropIds.Value
							Me.BumpContentsVersion()
					End Select
				End If

				Me.NotifyPropChange(ValueListPropIds.ValueListItems, propChange)
			End If
		End Sub

		''' <summary>
		''' Implementation of ISerialization for streaming the value list out.
		''' </summary>
		''' <param name="info">The SerializationInfo that is to be populated.</param>
		''' <param name="context">StreamingContext that describes this serilization operations.</param>

		Private Sub ISerializable_GetObjectData(info As System.Runtime.Serialization.SerializationInfo,  context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
			If Me.ShouldSerializeAppearance() Then
				Utils.SerializeProperty(info, "Appearance", Me.appearanceHolder)
			End If

			If Me.ShouldSerializeDisplayStyle() Then
				Utils.SerializeProperty(info, "DisplayStyle", Me.DisplayStyle)
			End If

			If Me.ShouldSerializeKey() Then
				Utils.SerializeProperty(info, "Key", Me.Key)
			End If

			' Don't serialize SortStyle and ValueListItems if default
			' 
			If Me.ShouldSerializeSortStyle() Then
				Utils.SerializeProperty(info, "SortStyle", Me.SortStyle)
			End If


			Me.SerializeTag(info)

			If Me.ShouldSerializeValueListItems() Then
				Utils.SerializeProperty(info, "Items", Me.ValueListItems)
			End If


			' The internal id is always serialized because not serializing it 
			' causes any references of the object by other objects to break.
			' 
			Utils.SerializeProperty(info, "Id", Me._internalID)

			If Me.ShouldSerializeDropDownListAlignment() Then
				Utils.SerializeProperty(info, "DropDownListAlignment", Me.DropDownListAlignment)
			End If

			If Me.ShouldSerializeDropDownListWidth() Then
				Utils.SerializeProperty(info, "DropDownListWidth", Me.DropDownListWidth)
			End If
			If Me.ShouldSerializeMaxDropDownItems() Then
				Utils.SerializeProperty(info, "MaxDropDownItems", Me.MaxDropDownItems)
			End If
			If Me.ShouldSerializeDropDownListMinWidth() Then
				Utils.SerializeProperty(info, "DropDownListMinWidth", Me.DropDownListMinWidth)
			End If

			' Extension point to save off derived class data.
			'
			Me.GetObjectData(info, context)
		End Sub

		''' <summary>
		''' Called by the runtime when deserialization is complete.
		''' </summary>
		''' <param name="sender">Object that was being serialized.</param>
		Private Sub ISerializable_OnDeserialization(sender As Object) Implements IDeserializationCallback.OnDeserialization

			' The items collection may not have been deserialized.
			' 
			If Not Me._valueListItems Is Nothing Then
				' The deserialization constructor assigns these objects without hooking their
				' events, so their changes reach this list only from here on.
				AddHandler Me._valueListItems.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If Not (Me.appearanceHolder Is Nothing) Then
				AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			Me.OnDeserialization(sender)
		End Sub

		''' <summary>
		''' Copies the properties of the specified collection into this one.
		''' </summary>
		''' <param name="source"></param>
		Friend Sub InitializeFrom(source As ValueList)
			' These go through the setters, so change notifications fire, and an out-of-range
			' DisplayStyle throws.
			Me.SortStyle = source._sortStyle
			Me.DisplayStyle = source._displayStyle

			Me.Key = source.Key

			' Reading ValueListItems allocates the collection on both lists, so this copy always
			' runs.
			If Not (Me.ValueListItems Is Nothing) AndAlso Not source.ValueListItems Is Nothing Then
				Me._valueListItems.InitializeFrom(source._valueListItems)
			End If

			If source.ShouldSerializeTag() Then  
				Me.tagValue = source.Tag
			End If

			' Copy local storage values of any subobjects
			' So these relationships would be reinitialized.
			If source.HasAppearance Then
				Me.appearanceHolder = source.appearanceHolder.Clone()
				AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			' The copy takes the source's ID, so both lists answer to the same ID.
			Me._internalID = source._internalID

			' Only these three drop-down settings are copied. DropDownListMinWidth, the draw and
			' format settings and ScaleItemImage keep this list's values.
			Me._dropdownListAlignment = source._dropdownListAlignment
			Me._dropdownListWidth = source._dropdownListWidth
			Me._maxDropDownItems = source._maxDropDownItems

		End Sub

		''' <summary>
		''' Get VALUELIST items
		''' </summary>
		''' <param name="allocateIfNecessary"></param>
		''' <returns></returns>
		Friend Function GetValueListItems(allocateIfNecessary As Boolean) As ValueListItemsCollection

			' The collection is created lazily. Its handler is hooked and InitializeValueListItems
			' is raised only on this first allocation. Any read of ValueListItems allocates it.
			If allocateIfNecessary AndAlso Me._valueListItems Is Nothing Then
				Me._valueListItems = New ValueListItemsCollection(Me)

				If Not (Me._valueListItems Is Nothing) Then
					AddHandler Me._valueListItems.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				RaiseEvent InitializeValueListItems(Me, EventArgs.Empty)
			End If

			Return Me._valueListItems

		End Function


		''' <summary>
		''' Indicates if string values are sorted within the ComboBox.
		''' </summary>
		<LocalizedCategory("LC_Behavior"), _
		LocalizedDescription("LD_ValueList_P_SortStyle")> _
		Public Overridable Property SortStyle() As ValueListSortStyle
			Get
				Return Me._sortStyle
			End Get
			Set

				If Me._sortStyle = value Then
					Return
				End If

				Me._sortStyle = value

				' Mark the items as unsorted, so they're repopulated
				' before being drawn. This causes them to get re-sorted
				' if necessary.
				'
				If Not (Me._valueListItems Is Nothing) Then
					' Marking the sort dirty makes the next EnsureSortOrder resort the items under
					' the new style.
					Me._valueListItems.DirtySortFlag()
				End If

				Me.BumpContentsVersion()

				' We have to uncheck the item otherwise its still checked out
				' of synchronization with dataValue
				'
				If Not (Me.DropDown Is Nothing) AndAlso Me.DropDown.SelectedIndex > - 1 Then
					Me.DropDown.SelectedIndex = - 1
				End If

				Me.NotifyPropChange(ValueListPropIds.SortStyle)

			End Set
		End Property

		''' <summary>
		''' Bump the contents version. Must be called any time the collection
		''' of columns or rows, or the info within the rows, changes in a 
		''' way that would affect their visual appearance.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub BumpContentsVersion()
			Me._contentsVersion += 1
		End Sub

		''' <summary>
		''' Returns the contents version #.
		''' </summary>
		Friend ReadOnly Property ContentsVersion() As Integer
			Get
				Return Me._contentsVersion
			End Get
		End Property


		''' <summary>
		''' Determines how the element should be displayed
		''' </summary>
		<LocalizedDescription("LD_ValueList_P_DisplayStyle"), _
		LocalizedCategory("LC_Behavior")> _
		Public Overridable Property DisplayStyle() As ValueListDisplayStyle
			Get
				Return Me._displayStyle
			End Get
			Set

				' This is a range test, so it relies on Default and Picture being the lowest and
				' highest members.
				If value < ValueListDisplayStyle.Default OrElse value > ValueListDisplayStyle.Picture Then
					Throw New InvalidEnumArgumentException()
				End If

				If Me._displayStyle = value Then
					Return
				End If

				Me._displayStyle = value
				Me.BumpContentsVersion()
				Me.NotifyPropChange(ValueListPropIds.DisplayStyle)

			End Set
		End Property

		''' <summary>
		''' Specifies how image should be scaled if its size is bigger than ItemDisplayStyle.ImageSize
		''' </summary>
		Public Property ScaleItemImage As ScaleImage
			Get
				Return Me._scaleItemImage
			End Get
			Set(value As ScaleImage)
				If Me._scaleItemImage <> value Then
					' The value is validated only when it differs from the current one.
					If Not System.Enum.IsDefined(GetType(ScaleImage), value) Then
						Throw New System.ComponentModel.InvalidEnumArgumentException("ScaleItemImage", CInt(value), GetType(ScaleImage))
					End If

					Me._scaleItemImage = value
				End If
			End Set
		End Property

		Protected Function ShouldSerializeScaleItemImage() As Boolean
			Return ScaleImage.OnlyWhenNeeded <> Me._scaleItemImage
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetScaleItemImage()
			Me._scaleItemImage = ScaleImage.OnlyWhenNeeded
		End Sub

		''' <summary>
		''' The Appearance that controls the visual displayed for the value list. The
		''' value associated with the active row(s) appear with this appearance (or a
		''' modified version of it).
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		LocalizedCategory("LC_Appearance"), _
		LocalizedDescription("LD_ValueList_P_Appearance")> _
		Public Property Appearance() As AppearanceBase
			Get
				' Reading Appearance creates a holder, but HasAppearance still reports only what
				' the holder itself says.
				If Me.appearanceHolder Is Nothing Then
					Me.appearanceHolder = New AppearanceHolder()
					AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If Not (Me._appearances Is Nothing) Then
					Me.appearanceHolder.Collection = Me._appearances
				End If

				Return Me.appearanceHolder.Appearance
			End Get
			Set(value As AppearanceBase)
				' The assignment and notification are skipped only when a holder already has this
				' exact appearance.
				If Me.appearanceHolder Is Nothing OrElse Not Me.appearanceHolder.HasAppearance OrElse Me.appearanceHolder.Appearance IsNot value Then

					If Me.appearanceHolder Is Nothing Then
						Me.appearanceHolder = New AppearanceHolder()
						AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not (Me._appearances Is Nothing) Then
						Me.appearanceHolder.Collection = Me._appearances
					End If

					Me.appearanceHolder.Appearance = value

					Me.NotifyPropChange(ValueListPropIds.Appearance, Nothing)
				End If
			End Set
		End Property

		''' <summary>
		''' Indicates if the list of items is sorted (and if so, in what direction)
		''' </summary>
		Friend ReadOnly Property IsSorted() As Boolean
			Get
				Return Not ValueListSortStyle.None = Me._sortStyle
			End Get
		End Property


		''' <summary>
		''' Exposes the associated appearance collection
		''' </summary>
		<Browsable(False), _
		EditorBrowsable(EditorBrowsableState.Advanced), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property Appearances() As AppearancesCollection
			Get
				Return Me._appearances
			End Get
		End Property

		Friend Sub LoadCombo(dropDown As ValueListDropDown)
			' The load is skipped only when all three hold: the drop-down was last filled from
			' this list, at this list's contents version, and nobody has called ForceLoadCombo
			' since. A drop-down last filled by another list always reloads, even if the version
			' numbers happen to match.
			If dropDown.ContentsVersion = Me.ContentsVersion AndAlso dropDown.ContentSupplier Is Me AndAlso Not Me.forceLoadComboFlag Then
				Return
			End If

			Me.forceLoadComboFlag = False
			Me.longestItemWidth = 0

			' This is paired with ReleaseCachedGraphics after the items are measured.
			Dim graphics As Graphics = DrawUtility.GetCachedGraphics(dropDown)

			Dim data As AppearanceData = New AppearanceData()

			' Initialize the appearance.
			Dim flags As AppearancePropFlags
			If Me.HasAppearance Then
				' Only font and image settings are merged, because those are what the item
				' measurement depends on.
				flags = AppearancePropFlags.FontName Or AppearancePropFlags.Image Or AppearancePropFlags.FontBold Or AppearancePropFlags.FontItalic Or AppearancePropFlags.FontUnderline Or AppearancePropFlags.FontStrikeout Or AppearancePropFlags.FontSize

				Me.Appearance.MergeData(data, flags)
			End If

			' The selection is captured before ResetContents empties the drop-down. It is restored
			' below only if the same object is still in the new contents.
			Dim oldSelectedItem As ValueListItem = TryCast(dropDown.SelectedItem, ValueListItem)
			dropDown.ResetContents()

			' Add MRU list items
			'
			If Not (Me.MRUListProvider Is Nothing) AndAlso Me.MRUListProvider.SupportsMRUList Then
				Dim maxMruItemWidth As Integer = 0
				Dim mruItemWidth As Integer
				For Each value As Object In Me.MRUListProvider.MRUList
					Dim tempIndex As Integer = 0

					Dim item As ValueListItem = Me.ValueListItems.GetItemFromDataValue(tempIndex, value)

					If Not (item Is Nothing) Then
						Me.DropDown.AddOwnerDrawItem(item, graphics, If(Me._owner Is Nothing, System.Drawing.Size.Empty, Me._owner.SizeOfImages), data, mruItemWidth)
					End If
					If maxMruItemWidth < mruItemWidth Then
						maxMruItemWidth = mruItemWidth
					End If
				Next

				Me.longestItemWidth = maxMruItemWidth
			End If

			Me.GetValueListItems(True)

			' Force a synchronization of the order in case the list was
			' resorted in response to a critical property being changed.
			'
			Me.EnsureSortOrder()
			' Add items from the ValueListItems
			'
			Dim nItemCount As Integer = Me.ValueListItems.Count

			' Report that we have 200 items, so that we don't fire the initialize
			' event 200 separate times.
			Dim reportStep As Integer = If(nItemCount <= 200, 1, nItemCount \ 200)

			' Without an owner, images are measured at an empty size.
			Dim imageSize As System.Drawing.Size = If(Me._owner Is Nothing, System.Drawing.Size.Empty, Me._owner.SizeOfImages)

			Dim maxListItemWidth As Integer = 0
			For i As Integer = 0 To Me.ValueListItems.Count - 1
				Dim listItemWidth As Integer = 0
				' Every reportStep-th item is reported, which keeps the number of reports near
				' 200. Example: 1000 items give a step of 5 and 200 reports. 450 items give a step
				' of 2 and 225 reports. Lists of 200 items or fewer report every item.
				Dim shouldReport As Boolean = 0 = (i Mod reportStep)

				dropDown.AddOwnerDrawItem(Me.ValueListItems(i), graphics, imageSize, data, listItemWidth, shouldReport)

				If maxListItemWidth < listItemWidth Then
					maxListItemWidth = listItemWidth
				End If
			Next

			' longestItemWidth ends as the widest of the MRU rows and the regular rows.
			If Me.longestItemWidth < maxListItemWidth Then
				Me.longestItemWidth = maxListItemWidth
			End If

			DrawUtility.ReleaseCachedGraphics(graphics)

			' The drop-down is stamped only after it is fully loaded, so the next call can skip
			' the reload.
			dropDown.ContentsVersion = Me._contentsVersion
			dropDown.ContentSupplier = Me

			' Set the previously selected item.
			'
			If (Not oldSelectedItem Is Nothing) AndAlso dropDown.Items.Contains(oldSelectedItem) Then
				Try
					' The flag stops the selection-changed handling from reacting to this restore.
					' The Finally clears the flag even if setting the item throws.
					dropDown.suppressOnSelectedItemChanged = True
					dropDown.SelectedItem = oldSelectedItem
				Finally
					dropDown.suppressOnSelectedItemChanged = False
				End Try
			End If
		End Sub

		''' <summary>
		''' If the sort style indicated that we should sort the items and we
		''' haven't done so already, calls into the ValueListItemsCollection
		''' to sort.
		''' </summary>
		Private Sub EnsureSortOrder()
			If Not (Me._valueListItems Is Nothing) Then
				Me._valueListItems.SortItems()
			End If
		End Sub

		''' <summary>
		''' Given a starting value (which might be an incomplete portion of a 
		''' valid value), this routine will find the matching item. This is used
		''' to detect incomplete values, or matches in the case where we're 
		''' looking for a partial match in certain display modes (e.g., the 
		''' display is data value, but the user is typing text).
		''' </summary>
		''' <param name="displayTextPrefix">String to be matched.</param>
		''' <param name="beginAtIndex">The index at which to begin the search.</param>
		Friend Function FindByTextPartial( displayTextPrefix As String,
		                                   ByRef lastValueListIndex As Integer, 
		                                   beginAtIndex As Integer ) As ValueListItem

			' Forces a valuelist items to get initialized
			Dim items As ValueListItemsCollection = Me.GetValueListItems(True)

			' Force a sort order before we start
			'
			Me.EnsureSortOrder()
			' Ask the collection to find what we want
			'
			Return items.GetItemFromDisplayText(lastValueListIndex, displayTextPrefix, beginAtIndex, True)
		End Function

		''' <summary>
		''' Given a display text, this routine will find the item whose text
		''' matches it exactly.
		''' </summary>
		''' <param name="displayText">String to be matched.</param>
		''' <param name="beginAtIndex">The index at which to begin the search.</param>
		Friend Function FindByTextExact( displayText As String, ByRef beginAtIndex As Integer ) As ValueListItem

			' Forces a valuelist items to get initialized
			Dim items As ValueListItemsCollection = Me.GetValueListItems(True)

			' Force a sort order before we start
			'
			Me.EnsureSortOrder()

			' Ask the collection to find what we want
			'
			Dim tempIndex As Integer = -1

			' The found index is discarded. Callers get only the item.
			Return items.GetItemFromDisplayText(tempIndex, displayText, beginAtIndex, False)
		End Function

		Friend Function FindByDisplayText(displayText As String) As ValueListItem
			Dim tempIndex As Integer = -1

			Return Me.FindByDisplayText(tempIndex, displayText)
		End Function

		Friend Function FindByDataValue(ByRef lastValueListIndex As Integer, dataValue As Object) As ValueListItem
			Dim items As ValueListItemsCollection = Me.GetValueListItems(True)

			Me.EnsureSortOrder()

			Return items.GetItemFromDataValue(lastValueListIndex, dataValue)
		End Function

		Friend Function FindByDisplayText( ByRef lastValueListIndex As Integer, displayText As String ) As ValueListItem
			' Forces a valuelist items to get initialized
			Dim items As ValueListItemsCollection = Me.GetValueListItems( True )

			' Force a sort order before we start
			'
			Me.EnsureSortOrder()

			' Ask the collection to find what we want
			'
			If ValueListDisplayStyle.DataValue = Me.DisplayStyle OrElse ValueListDisplayStyle.DataValueAndPicture = Me.DisplayStyle Then
				' With a data-value display style the shown text is the data value, so the text is
				' matched against data values.
				Return items.GetItemFromDataValue( lastValueListIndex, displayText )
			Else
				If ValueListDisplayStyle.DisplayText = Me.DisplayStyle OrElse ValueListDisplayStyle.DisplayTextAndPicture = Me.DisplayStyle Then
					Return items.GetItemFromDisplayText( lastValueListIndex, displayText, -1, False )
				Else
					If ValueListDisplayStyle.Default = Me.DisplayStyle Then
						Return items.GetItemFromDisplayTextOnly( lastValueListIndex, displayText )
					Else
						' Picture style shows no text, so a text never matches.
						Return Nothing
					End If
				End If
			End If
		End Function

		Friend Function FindFirstPicture() As ValueListItem
			Return Me.GetValueListItems(True).FindFirstPicture()
		End Function

		Friend Function FindByTextExactFrom( criteria As String, beginAtIndex As Integer ) As ValueListItem

			' The start index is copied because FindByTextExact takes it ByRef, which keeps the
			' caller's argument unchanged.
			Dim startIndex As Integer = beginAtIndex

			Return Me.FindByTextExact( criteria, startIndex )

		End Function

		''' <summary>
		''' Indicates that our AppearanceHolders should use the specified collection.
		''' </summary>
		Friend Sub InitAppearanceHolders()
			If Not (Me._appearances Is Nothing) Then
				If Not (Me.appearanceHolder Is Nothing) Then
					Me.appearanceHolder.Collection = Me._appearances
				End If

				If Not (Me._valueListItems Is Nothing) Then
					Me._valueListItems.InitAppearanceHolders()
				End If
			End If
		End Sub

	

		''' <summary>
		''' Indicates if the element has a specific appearance (of one is being explicitly used).
		''' </summary>
		<Browsable(False)> _
		Public ReadOnly Property HasAppearance() As Boolean
			Get
				Return Not (Me.appearanceHolder Is Nothing) AndAlso Me.appearanceHolder.HasAppearance
			End Get
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeAppearance() As Boolean
			Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
		End Function

		''' <summary>
		''' Resets the appearance.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAppearance()
			If Me.HasAppearance Then
				Me.appearanceHolder.Reset()
				Me.NotifyPropChange(ValueListPropIds.Appearance)
			End If
		End Sub

		Protected Friend Function ShouldSerialize() As Boolean
			Return True
		End Function

		Friend ReadOnly Property DisplayPicture() As Boolean
			Get
				Return ValueListDisplayStyle.Default = Me.DisplayStyle OrElse ValueListDisplayStyle.DataValueAndPicture = Me.DisplayStyle OrElse _
					ValueListDisplayStyle.DisplayTextAndPicture = Me.DisplayStyle OrElse ValueListDisplayStyle.Picture = Me.DisplayStyle
			End Get
		End Property


		''' <summary>
		''' Release any resources
		''' </summary>
		Protected Overrides Sub OnDispose()
			' The handler is removed first, so nothing raised by the reset reaches this list.
			If Not (Me.appearanceHolder Is Nothing) Then
				RemoveHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.appearanceHolder.Reset()
				Me.appearanceHolder = Nothing
			End If

			Me.ValueListItems.Dispose()

			If Not (Me._dropDown Is Nothing) Then
				Me._dropDown.Dispose()
			End If

			If Not (Me.customFont Is Nothing) Then
				Me.customFont.Dispose()
				Me.customFont = Nothing
			End If

			MyBase.OnDispose()

		End Sub

		''' <summary>
		''' Resets DisplayStyle propety to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetDisplayStyle()
			' This goes through the setter, which notifies only when the style actually changes.
			Me.DisplayStyle = ValueListDisplayStyle.Default
		End Sub

		''' <summary>
		''' Resets SortStyle propety to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetSortStyle()
			' The field is assigned directly, so unlike ResetDisplayStyle this neither marks the
			' items for resorting, bumps the version, nor notifies.
			Me._sortStyle = ValueListSortStyle.None
		End Sub

		Protected Function ShouldSerializeDisplayStyle() As Boolean
			Return ValueListDisplayStyle.Default <> Me._displayStyle
		End Function

		Protected Function ShouldSerializeSortStyle() As Boolean
			Return ValueListSortStyle.None <> Me._sortStyle
		End Function

		''' <summary>
		''' Initializes the ContentsVersion value
		''' </summary>
		Friend Sub ResetContentsVersion()
			Me._contentsVersion = 0
		End Sub

		''' <summary>
		''' Resets all properties to their default values.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub Reset()
			' Reset leaves the key, tag, ID, owner, drop-down, MRU provider and ItemHeight
			' untouched. ResetValueListItems clears existing items but does not create the
			' collection.
			Me.ResetAppearance()
			Me.ResetContentsVersion()
			Me.ResetDisplayStyle()
			Me.ResetSortStyle()
			Me.ResetValueListItems()
			Me.ResetDropDownListAlignment()
			Me.ResetDropDownListWidth()
			Me.ResetMaxDropDownItems()
			Me.ResetDrawMode()
			Me.ResetFormatString()
			Me.ResetFormatProvider()
			Me.ResetDropDownListMinWidth()
			Me.ResetScaleItemImage()
		End Sub

		''' <summary>
		''' Called after appearance collection is established.
		''' </summary>
		''' <param name="appearances">AppearancesCollection that this value list will be associated with</param>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub InitAppearances(appearances As AppearancesCollection)
			Me._appearances = appearances

			' The holder is pointed at the collection only when it has an appearance, and items
			' are re-attached to this list in every case.
			If Me.HasAppearance AndAlso Not (Me._appearances Is Nothing) Then
				Me.appearanceHolder.Collection = Me._appearances
			End If

			If Not (Me._valueListItems Is Nothing) Then
				Me._valueListItems.InitValueList(Me)
			End If
		End Sub

		#Region "IValueList Methods"

		''' <summary>
		''' This method should be called when the usercontrol wants
		''' to close up the drop-down part of the value list. This would normally
		''' be called if the input focus moves to another cell/element, or if the
		''' value copied to the cell.
		''' </summary>
		Private Sub IValueList_CloseUp() Implements IValueList.CloseUp
			' The owner is told only when an open drop-down is actually closed.
			If Not (Me._dropDown Is Nothing) AndAlso Me._dropDown.DroppedDown Then
				Me._dropDown.DroppedDown = False

				If Not (Me._owner Is Nothing) Then
					' Notify the owner that the dropdown is no longer visible
					Me._owner.OnCloseUp()
				End If

			End If

		End Sub


		''' <summary>
		''' The DrawString dialog reference must be returned by this property
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public Property DrawString() As IDrawString
			Get
				Return Me._drawString
			End Get
			Set
				Me._drawString = value
			End Set
		End Property


		''' <summary>
		'''	Property to access the associated ComboBox control
		''' </summary>
		Friend ReadOnly Property DropDown() As ValueListDropDown
			Get

				' The drop-down is created only once an owner is active. Until then this returns
				' Nothing, and callers must allow for that.
				If Me._dropDown Is Nothing AndAlso Not Me._owner Is Nothing Then
					Me._dropDown = New ValueListDropDown(Me)

					' The font of the freshly built drop-down is kept as the base. SetDropDownFont
					' builds custom fonts from it and falls back to it when no custom font
					' resolves.
					Me.baseFont = Me._dropDown.Font

					' Attempt to resolve and set the font on the dropdown because the user may
					' have set the font on one of the appearances which needs to be applied to
					' the value list font.
					'
					If Not (Me.Owner Is Nothing) Then
						Dim data As AppearanceData = New AppearanceData()
						Dim flags As AppearancePropFlags = AppearancePropFlags.FontData
						Me.Owner.ResolveValueListAppearance(data, flags)
						' _dropDown is already assigned at this point, so the DropDown read inside
						' SetDropDownFont returns this instance instead of creating another.
						Me.SetDropDownFont(data)
					End If

					' The dropdown has been created, so load it
					Me.LoadCombo(Me._dropDown)
				End If

				Return Me._dropDown
			End Get
		End Property

		''' <summary>
		''' Indicates whether the dropdown's combobox has the focus
		''' </summary>
		Friend ReadOnly Property IsDropDownComboFocused() As Boolean
			Get
				' The field is used so that checking focus never creates the drop-down.
				Return Not (Me._dropDown Is Nothing) AndAlso Not Me._dropDown.IsDisposed AndAlso Me._dropDown.Focused
			End Get
		End Property


		''' <summary>
		''' This property can be used to determine whether the ValueList is being sorted 
		''' by value as opposed to by DisplayText
		''' </summary>
		Private ReadOnly Property IValueList_SortByValue() As Boolean Implements IValueList.SortByValue
			Get
				' Sort style is set such that the VL is sorted by value
				If ValueListSortStyle.AscendingByValue = Me.SortStyle OrElse ValueListSortStyle.DescendingByValue = Me.SortStyle Then
					' SortByValue is true when the sort uses values, or when the display shows
					' values or only pictures.
					Return True
				End If

				' Display style is set such that we expect the sort order to be by value
				If ValueListDisplayStyle.DataValue = Me.DisplayStyle OrElse ValueListDisplayStyle.DataValueAndPicture = Me.DisplayStyle OrElse ValueListDisplayStyle.Picture = Me.DisplayStyle Then
					Return True
				End If

				Return False
			End Get
		End Property

		''' <summary>
		''' This method is called to indicate that a cell/element is
		''' formed within the context of this value list.
		''' </summary>
		''' <param name="owner"></param>
		Private Sub IValueList_Activate(owner As IValueListOwner) Implements IValueList.Activate
			' This assumes that there will only be one simultaneous context
			' for a value list. This seems like a reasonable assumption,
			' since value lists are typically contained (stored) within the
			' grid layout.
			'
			If Me._owner Is Nothing Then
				' The first owner is taken at once, so the owner-change checks at the end of this
				' method act only when a different owner replaces an active one.
				Me._owner = owner
			End If

			If Not (owner Is Nothing) Then
				' Check if the last owner ref is different than the current 
				' owner.
				' 
				Dim ownerChanged As Boolean = False

				If Not (Me._dropDown Is Nothing) Then
					Dim ownerControl As Control = owner.Control

					' The drop-down is rebuilt when the owner control changes, or when the same
					' control now has a different window handle, for example after its handle was
					' recreated.
					If Not (ownerControl Is Me.lastOwner) Then
						ownerChanged = True

					Else
						If ownerControl Is Nothing OrElse Not ownerControl.IsHandleCreated Then
							' With no handle now, the owner counts as changed only if a handle was
							' recorded last time.
							ownerChanged = (Me.lastOwnerHandle <> IntPtr.Zero)
						Else
							Dim newHandle As IntPtr = ownerControl.Handle

							If Not (newHandle = Me.lastOwnerHandle) Then
								ownerChanged = True
							End If
						End If
					End If
				End If

				If Not (Me._dropDown Is Nothing) Then
					If ownerChanged Then
						' The field is cleared so the DropDown read below builds a new drop-down
						' under the new parent.
						Me._dropDown.Dispose()
						Me._dropDown = Nothing
					End If
				End If

				If Not (Me._dropDown Is Nothing) OrElse Not (owner.Control Is Nothing) Then
					Me.lastOwner = owner.Control
					' Reading Control.Handle creates the handle if it does not exist yet.
					Me.lastOwnerHandle = If(owner.Control Is Nothing, IntPtr.Zero, owner.Control.Handle)

					Me.DropDown.Parent = owner.Control
				End If
			End If

			' Don't bother loading combo if ValueList doesn't have any items to load.
			' 
			If Not (Me._dropDown Is Nothing) OrElse Not (Me._valueListItems Is Nothing) Then
				' The flag bypasses the version test in LoadCombo, which could otherwise pass
				' while the drop-down holds no rows.
				If Me.ValueListItems.Count > 0 AndAlso Me.DropDown.Items.Count = 0 Then
					Me.forceLoadComboFlag = True
					Me.LoadCombo(Me.DropDown)
				End If
			End If

			If Me._owner Is owner Then
				Return
			End If

			' Only one owner is tracked. The previous owner's drop-down is closed before the new
			' owner takes over.
			If Not (Me._owner Is Nothing) AndAlso CType(Me, IValueList).IsDroppedDown Then
				CType(Me, IValueList).CloseUp()
			End If

			' The owner has changed. Set the newly activated owner to be
			' the owner.
			'
			Me._owner = owner
		End Sub


		''' <summary>
		''' The owner associated with this ValueList. This can be null.
		''' <seealso cref="Activate"/>
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public ReadOnly Property Owner() As IValueListOwner
			Get
				Return Me._owner
			End Get
		End Property

		''' <summary>
		''' Helper function moves to the appropriate item, if calling this function moves to an item above or below the currently selected item
		''' </summary>
		''' <param name="pageUp">If true, then it is a pageUp operation. If false, then it is a pageDown operation</param>
		Private Sub IValueList_ScrollPageUpPageDown(pageUp As Boolean) Implements IValueList.ScrollPageUpPageDown
			' Makes the drop down valid
			'
			If Not (Me.DropDown Is Nothing) AndAlso Me.DropDown.Items.Count = 0 Then
				Me.LoadCombo(Me.DropDown)
			End If

			' A page is MaxDropDownItems rows. Example: with 8 per page and 10 rows, page up from
			' row 3 clamps to row 0 and page down from row 3 clamps to row 9. With no selection
			' (-1), page down goes to row 7.
			Dim numVisibleItems As Integer = Me.DropDown.MaxDropDownItems

			' make the item scroll if there are any items in the combo/listbox
			' 
			If Me.ValueListItems.Count > 0 Then
				If pageUp Then
					Dim newIndex As Integer = Me.DropDown.SelectedIndex - numVisibleItems

					' make sure that index is not less than zero
					If newIndex < 0 Then
						Me.DropDown.SelectedIndex = 0
					Else
						Me.DropDown.SelectedIndex = newIndex
					End If
				Else
					Dim newIndex As Integer = Me.DropDown.SelectedIndex + numVisibleItems

					If newIndex > Me.DropDown.Items.Count - 1 Then
						Me.DropDown.SelectedIndex = Me.DropDown.Items.Count - 1
					Else
						Me.DropDown.SelectedIndex = newIndex
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' This method is called to indicate that a cell/element is no longer
		''' going to use the ValueList. If there are no other users, the value
		''' list should be cleaned up.
		''' </summary>
		''' <param name="owner">The IValueListOwner that was being used.</param>
		Private Sub IValueList_DeActivate(owner As IValueListOwner) Implements IValueList.DeActivate
			' If we've been activated with a different owner, don't
			' do anything.
			'
			If Not (Me._owner Is owner) Then
				Return
			End If

			' Ensure the dropdown is closed before unparenting.
			If CType(Me, IValueList).IsDroppedDown Then
				CType(Me, IValueList).CloseUp()
			End If

			' The owner is cleared before the unparent is queued. UnparentDropdown checks that it
			' is still cleared.
			Me._owner = Nothing

			If Not (Me._dropDown Is Nothing) AndAlso Me.CanUnparentDropdown Then

				If Me._dropDown.IsHandleCreated AndAlso Not Me._dropDown.Disposing Then
					' Use BeginInvoke instead of Invoke. Invoke was causing a performance regression
					' in disposing of the dropdown.
					' 
					Me._dropDown.BeginInvoke( New System.Windows.Forms.MethodInvoker( AddressOf Me.UnparentDropdown ) )
				Else
					If Not (Me.lastOwner Is Nothing) AndAlso Me.lastOwner.IsHandleCreated AndAlso Not Me._dropDown.Disposing Then
						Me.lastOwner.BeginInvoke( New System.Windows.Forms.MethodInvoker( AddressOf Me.UnparentDropdown ) )
					Else
						' With no handle available to queue on, the drop-down is unparented
						' immediately.
						Me._dropDown.Parent = Nothing
					End If
				End If
			End If

		End Sub

		Private Sub UnparentDropdown()

			' Make sure we check this in case the value list was re-activated.
			'
			If (Not Me._dropDown Is Nothing) AndAlso Me._owner Is Nothing AndAlso Not Me._dropDown.IsDisposed AndAlso Not Me._dropDown.Disposing AndAlso Me.CanUnparentDropdown Then
				Me._dropDown.Parent = Nothing
			End If
		End Sub

		''' <summary>
		''' Calling this methods will popup the drop-down associated with the value
		''' list. Typically this is called when the F4 key is pressed.
		''' </summary>
		''' <param name="cellAreaInScreenCoords"></param>
		''' <param name="index"></param>
		''' <param name="text"></param>
		''' <returns>
		''' Always returns true.
		''' </returns>
		Private Function IValueList_DropDown(cellAreaInScreenCoords As Rectangle, index As Integer, text As String) As Boolean Implements IValueList.DropDown
			' Calling this while the drop-down is open closes it. The setup below runs only when
			' opening.
			Dim doDropDown As Boolean = Not Me.DropDown.DroppedDown

			If doDropDown Then
				Me.DropDown.MaxDropDownItems = Me.MaxDropDownItems

				' Set the draw mode to the current DrawMode
				Me.DropDown.DrawMode = Me.DrawMode

				' Sometimes the DropDown will already have been created but might be out of synch
				' with the ValueListItems. In those cases, we need Put the ValueListItems into the
				' dropdown before showing it.
				Me.LoadCombo(Me.DropDown)

				' Ensure that dropdown's width and such is good otherwise it can end up
				' flashing white as other properties get set.
				Dim tempRectangle As Rectangle = Me._owner.Control.RectangleToClient(cellAreaInScreenCoords)

				' An owner must be active here, because the cell rectangle is converted through
				' the owner's control.
				Me.DropDown.SetListOriginAndExtent(tempRectangle)

				' Set the focus to the dropdown so that OnLostFocus is properly fired.
				' 
				Try
					Dim up As System.Security.Permissions.UIPermission = Nothing

					' The permission is asserted only when the drop-down type carries the same
					' public key, and the assertion is reverted right after Focus. Any failure to
					' focus is ignored and the drop-down still opens.
					If DisposableObject.HasSamePublicKey(Me.DropDown.GetType()) Then
						up = New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)
						up.Assert()
					End If

					Me.DropDown.Focus()

					If Not up Is Nothing Then System.Security.CodeAccessPermission.RevertAssert()

				Catch

				End Try

				' Text is set after focusing and loading, so it is applied to the filled list.
				Me.DropDown.Text = text
			End If

			Me.DropDown.DroppedDown = doDropDown

			' Always return true like the other versions of DropDown method.
			'
			Return True

		End Function

		''' <summary>
		''' Given the underlying value, this routine will get the associated
		''' displaytext. Optionally, the index of the displaytext should be filled
		''' in if not null.
		''' </summary>
		''' <param name="dataValue"></param>
		''' <param name="index"></param>
		''' <returns></returns>
		Private Function IValueList_GetText(dataValue As Object, ByRef index As Integer) As String Implements IValueList.GetText
			Dim item As ValueListItem = Me.FindByDataValue(index, dataValue)
			
			If item Is Nothing Then
				Return Nothing
			End If
			
			Return item.DisplayString
		
		End Function

		''' <summary>
		''' Returns the number of items in the ValueList
		''' </summary>
		''' <returns></returns>
		Private ReadOnly Property IValueList_ItemCount() As Integer Implements IValueList.ItemCount
			Get
				' MRU entries are counted on top of the items, because they are also listed as
				' separate drop-down rows.
				Dim count As Integer = Me.ValueListItems.Count

				If Not (Me.MRUListProvider Is Nothing) AndAlso Me.MRUListProvider.SupportsMRUList Then
					count += Me.MRUListProvider.MRUList.Count
				End If

				Return count
			End Get
		End Property

		''' <summary>
		''' Returns the displaytext for the given index
		''' </summary>
		''' <param name="index">The index of the item to stringize</param>
		''' <returns></returns>
		Private Function IValueList_GetText(index As Integer) As String Implements IValueList.GetText

			' An index out of range yields String.Empty, while the data-value overload yields
			' Nothing for a miss.
			If index >= 0 AndAlso index < Me.ValueListItems.Count Then
				Return Me.ValueListItems(index).DisplayString
			Else
				Return String.Empty
			End If

		End Function


		''' <summary>
		''' Given the displaytext, returns the associated value from the list. If
		''' the text is not found, null is returned. Optionally, if index is not
		''' null, it is filled in with the index of the value if it is found.
		''' </summary>
		''' <param name="text"></param>
		''' <param name="index"></param>
		''' <returns></returns>
		Private Function IValueList_GetValue(text As String, ByRef index As Integer) As Object Implements IValueList.GetValue
			Dim foundItem As Object = Me.FindByDisplayText(index, text)

			If foundItem Is Nothing Then
				Return foundItem
			End If
			
			If TypeOf foundItem Is ValueListItem Then
				Return DirectCast(foundItem, ValueListItem).DataValue
			Else
				Return foundItem
			End If
			
		End Function

		''' <summary>
		''' Given the displaytext, returns the associated value from the list. If
		''' the text is not found, null is returned. Optionally, if index is not
		''' null, it is filled in with the index of the value if it is found.
		''' </summary>
		''' <param name="text"></param>
		''' <param name="index"></param>
		''' <returns></returns>
		Private Function IValueList_GetValue(text As String, ByRef index As Integer, beginAtIndex As Integer, [partial] As Boolean) As Object Implements IValueList.GetValue
			Dim foundItem As Object = Nothing

			If Not [partial] Then
				foundItem = Me.FindByDisplayText(index, text)
			Else
				foundItem = Me.FindByTextPartial(text, index, beginAtIndex)
			End If

			If foundItem Is Nothing Then
				Return foundItem
			End If

			If TypeOf foundItem Is ValueListItem Then
				Return DirectCast(foundItem, ValueListItem).DataValue
			Else
				Return foundItem
			End If

		End Function


		Private Function IValueList_GetValue(index As Integer) As Object Implements IValueList.GetValue
			If index < 0 Then
				Return Nothing
			End If

			' Without a drop-down, the index is a position in ValueListItems. With a drop-down it
			' is a drop-down row, and MRU rows come first. So the same index can name different
			' items depending on whether the drop-down exists.
			If Me.DropDown Is Nothing Then
				If Me.ValueListItems.Count = 0 Then
					Return Nothing
				End If

				Dim vli As ValueListItem = Me.ValueListItems(index)

				If vli Is Nothing Then
					Return Nothing
				End If

				Return Me.ValueListItems(index).DataValue
			Else
				Dim rowData As Object = Nothing
				' Any failure reading the row is reported as ArgumentOutOfRangeException, whatever
				' its cause.
				Try
					rowData = Me.DropDown.GetItemData(index)
				Catch
					Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_119"))
				End Try

				Return rowData
			End If

		End Function

		''' <summary>
		''' This method will typically be called with the index of the item under
		''' the mouse. If the item is not Nothing, the implementor should resolve 
		''' any item and level specific appearance data with current data in AppData.
		''' </summary>
		''' <param name="itemIndex">The index of the item for which the callee would like resolution done.</param>
		''' <param name="appData">A returned AppearanceData with new information filled in.</param>
		''' <param name="flags">Contains flags indentifying which property values should be looked up.</param>
		Private Sub IValueList_ResolveItemAppearance(itemIndex As Integer, ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags) Implements IValueList.ResolveItemAppearance
			' Check for bad index
			'
			If itemIndex < 0 OrElse itemIndex >= Me.ValueListItems.Count Then
				Return
			End If

			Dim item As ValueListItem = Me.ValueListItems(itemIndex)

			If item.HasAppearance Then
				item.Appearance.MergeData(appData, flags)
			End If

		End Sub


		''' <summary>
		''' Returns true if the value list is currently displaying a drop-down
		''' </summary>
		Private ReadOnly Property IValueList_IsDroppedDown() As Boolean Implements IValueList.IsDroppedDown
			Get
				' Prevent unnecessary creation of the dropdown
				'
				Return Not (Me._dropDown Is Nothing) AndAlso Me.DropDown.DroppedDown

			End Get
		End Property

		''' <summary>
		''' Gets/Sets the selected item within the valuelist drop-down. Set sets the item and ensures
		''' it is visible
		''' </summary>
		Private Property IValueList_SelectedItemIndex() As Integer Implements IValueList.SelectedItemIndex
			Get
				Return Me.SelectedIndex
			End Get
			Set(value As Integer)
				Me.SelectedIndex = value
			End Set
		End Property

		''' <summary>
		''' Returns true if this VL should display text.
		''' </summary>
		Private ReadOnly Property IValueList_ShouldDisplayText() As Boolean Implements IValueList.ShouldDisplayText
			Get
				Return ValueListDisplayStyle.Picture <> Me.DisplayStyle
			End Get
		End Property

		''' <summary>
		''' Returns true if this VL should display image on the left side.
		''' </summary>
		Private ReadOnly Property IValueList_ShouldDisplayImage() As Boolean Implements IValueList.ShouldDisplayImage
			Get
				Return _
					ValueListDisplayStyle.DataValueAndPicture = Me.DisplayStyle OrElse ValueListDisplayStyle.DisplayTextAndPicture = Me.DisplayStyle OrElse _
					ValueListDisplayStyle.Picture = Me.DisplayStyle OrElse ValueListDisplayStyle.Default = Me.DisplayStyle
			End Get
		End Property


		''' <summary>
		''' Helper function moves to the next/previous item, 
		''' if calling this function moves to an item above(previous = true) or below(previous = false) the currently selected item
		''' </summary>
		''' <param name="previous">Indicates wether or not to move to the next or previous item</param>
		Private Sub IValueList_MoveNextItemPreviousItem(previous As Boolean) Implements IValueList.MoveNextItemPreviousItem
			' make sure the combo is populated
			If Not (Me.DropDown Is Nothing) AndAlso Me.DropDown.Items.Count = 0 Then
				Me.LoadCombo(Me.DropDown)
			End If

			' if there aren't any items then just get out of here...
			' make the item scroll if there are any items in the combo/listbox
			If Me.DropDown Is Nothing OrElse Me.DropDown.Items.Count = 0 Then
				Return
			End If

			' if there isn't an item selected, then select item # 0
			'
			If Me.DropDown.SelectedIndex = - 1 Then
					' With nothing selected, either direction selects the first row.
					Me.DropDown.SelectedIndex = 0
			Else
				If previous Then
					' if previous = true : then select the previous item
					'
					If Me.DropDown.SelectedIndex > 0 Then
						Me.DropDown.SelectedIndex -= 1
					End If

				ElseIf Me.DropDown.SelectedIndex < Me.DropDown.Items.Count - 1 Then
					
					' if previous = false : then select the next item
					'
					Me.DropDown.SelectedIndex += 1
				End If
			End If
		End Sub


		''' <summary>
		''' Helper function moves to the first/last item, if calling this function moves to the first/last item
		''' </summary>
		''' <param name="last">Indicates wether or not to move to the first/last item</param>
		Private Sub IValueList_MoveFirstItemLastItem(last As Boolean) Implements IValueList.MoveFirstItemLastItem
			' make sure the combo is populated
			If Not (Me.DropDown Is Nothing) AndAlso Me.DropDown.Items.Count = 0 Then
				Me.LoadCombo(Me.DropDown)
			End If
			' if there aren't any items then just get out of here...
			' make the item scroll if there are any items in the combo/listbox
			If Me.DropDown Is Nothing OrElse Me.DropDown.Items.Count = 0 Then
				Return
			End If
			If last Then
				' if last = true : then select the last item
				'
				Me.DropDown.SelectedIndex = Me.DropDown.Items.Count - 1
			Else
				' if last = false : then select the first item
				'
				Me.DropDown.SelectedIndex = 0
			End If
		End Sub


		#End Region

		''' <summary>
		''' Collection that belongs to.
		''' </summary>
		Friend Property Collection() As ValueListsCollection
			Get
				Return TryCast(Me.PrimaryCollection, ValueListsCollection)
			End Get

			Set(value As ValueListsCollection)
				Me.PrimaryCollection = value

				' An ID is assigned once, on first entry into a collection. A nonzero ID from
				' deserialization or InitializeFrom is kept.
				If Not (value Is Nothing) AndAlso Me._internalID = 0 Then
					Me._internalID = value.GetUniqueID()
				End If
			End Set
		End Property

		''' <summary>
		''' Used for Serialization.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
		Public ReadOnly Property InternalID() As Integer
			Get
				Return Me._internalID
			End Get
		End Property

		''' <summary>
		''' Indicates whether the dropdown can be detached from its parent control.
		''' </summary>
		Friend ReadOnly Property CanUnparentDropdown() As Boolean
			Get
				If Me._dropDown Is Nothing Then
					Return False
				End If

				Try
					' The assertion covers walking the parent chain. A SecurityException means the
					' drop-down is left parented.
					Dim uip As New UIPermission(UIPermissionWindow.AllWindows)
					uip.Assert()
					' traverse the controls parents tree to see if we have a parent which is being disposed
					' of. If so then don't set the child controls we need to set the parent to null else the new
					' handle creation could be ocurring in paint event causing a gdi leak.
					'
					Dim ctrl As Control = Me._dropDown.Parent

					' A drop-down with no parent has nothing to detach from.
					If ctrl Is Nothing Then

						Return False
					End If

					Do While Not (ctrl Is Nothing)

						If ctrl.Disposing OrElse ctrl.IsDisposed Then
							Return False
						End If

						ctrl = ctrl.Parent
					Loop

				Catch ex As System.Security.SecurityException
					Return False
				End Try

				Return True
			End Get
		End Property

		<LocalizedDescription("LD_ValueListBindableAttribute_P_MaxDropDownItems")> _
		Public Property MaxDropDownItems() As Integer
			Get
				Return Me._maxDropDownItems
			End Get
			Set(value As Integer)
				If Me._maxDropDownItems <> value Then
					Me._maxDropDownItems = value
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeMaxDropDownItems() As Boolean
			Return Me._maxDropDownItems <> ValueList.defaultMaxDropDownItems
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetMaxDropDownItems()
			Me._maxDropDownItems = ValueList.defaultMaxDropDownItems
		End Sub

		<LocalizedDescription("LD_ValueListBindableAttribute_P_DropDownListWidth")> _
		Public Property DropDownListWidth() As Int32
			Get
				Return Me._dropdownListWidth
			End Get
			Set(value As Int32)
				If Me._dropdownListWidth <> value Then
					Me._dropdownListWidth = value
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetDropDownListWidth()
			Me._dropdownListWidth = ValueList.defaultDropDownListWidth
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeDropDownListWidth() As Boolean
			Return _
			Me._dropdownListWidth <> ValueList.defaultDropDownListWidth
		End Function

		<LocalizedDescription("LD_ValueListBindableAttribute_P_DropDownListMinWidth")> _
		Public Property DropDownListMinWidth() As Int32
			Get
				Return Me._dropdownListMinWidth
			End Get
			Set(value As Int32)
				If Me._dropdownListMinWidth <> value Then
					' Negative widths are stored as 0. The clamp runs only when the value differs
					' from the current one, so setting -5 over 0 still leaves 0.
					If value < 0 Then
						value = 0
					End If
					Me._dropdownListMinWidth = value
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetDropDownListMinWidth()
			Me._dropdownListMinWidth = 0
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeDropDownListMinWidth() As Boolean
			Return Me._dropdownListMinWidth <> 0
		End Function

		<LocalizedDescription("LD_ValueListBindableAttribute_P_DropDownListAlignment")> _
		Public Property DropDownListAlignment() As DropDownListAlignment
			Get
				Return Me._dropdownListAlignment
			End Get
			Set(value As DropDownListAlignment)
				If Me._dropdownListAlignment <> value Then
					Me._dropdownListAlignment = value
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeDropDownListAlignment() As Boolean
			Return Me._dropdownListAlignment <> ValueList.defaultDropDownListAlignment
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetDropDownListAlignment()
			Me._dropdownListAlignment = ValueList.defaultDropDownListAlignment
		End Sub

		<LocalizedDescription("LD_ValueListBindableAttribute_P_SelectedItem")>  _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<Browsable(False)> _
		Public Property SelectedItem() As Object
			Get
				If Not Me.DropDown Is Nothing Then
					Return Me.DropDown.SelectedItem
				End If

				Return Nothing
			End Get
			Set(value As Object)
				If Not Me.DropDown Is Nothing Then
					Me.DropDown.SelectedItem = value
				End If
			End Set
		End Property

		<Browsable(False)> _
		<LocalizedDescription("LD_ValueListBindableAttribute_P_SelectedIndex")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property SelectedIndex() As Integer
			Get
				If Me.DropDown Is Nothing Then
					Return -1
				End If

				If Me.HasMRUItems Then
					' With MRU rows present, a drop-down index is not an item index. LoadCombo
					' adds each MRU row as an item found in ValueListItems, so IndexOf maps either
					' copy of a row back to the item's position. Any other selected object gives
					' -1.
					Dim item As ValueListItem = TryCast(Me.DropDown.SelectedItem, ValueListItem)

					If Not (item Is Nothing) Then
						Return Me.ValueListItems.IndexOf(item)
					Else
						Return -1
					End If
				Else
					Return Me.DropDown.SelectedIndex
				End If
			End Get
			Set(value As Integer)
				If Me.DropDown Is Nothing Then
					Return
				End If

				Me.LoadCombo(Me.DropDown)

				If Not Me.HasMRUItems Then
					' Without MRU rows the value is a drop-down row. Values at or past the row
					' count are ignored, and -1 marks the clear as intentional.
					If value < Me.DropDown.Items.Count Then
						If value = -1 Then
							Me.isClearingSelectedItem = True
						End If

						Me.DropDown.SelectedIndex = value
					End If
				Else
					If value = -1 Then
						Me.isClearingSelectedItem = True
						Me.DropDown.SelectedIndex = -1
					Else
						' MRU rows sit at the top of the drop-down, so an item index has to be
						' shifted by the MRU count. Example: with 3 MRU entries
						' GetLastMRUItemIndex returns 2, so item 2 lands on row 2 + 2 + 1 = 5. A
						' row past the end is ignored and the selection stays as it was.
						Dim index As Integer = value + Me.GetLastMRUItemIndex() + 1

						If index < Me.DropDown.Items.Count Then
							Me.DropDown.SelectedIndex = index
						End If
					End If
				End If
			End Set
		End Property

		<Browsable(False)> _
		<LocalizedDescription("LD_ValueListBindableAttribute_P_DrawMode")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property DrawMode() As System.Windows.Forms.DrawMode
			Get
				Return Me._drawMode
			End Get
			Set(value As System.Windows.Forms.DrawMode)
				' throw an exception if trying to set this to normal because normal is not
				' an option at runtime
				If Me._drawMode <> value Then
					' The default is OwnerDrawVariable, so Normal always differs from the current
					' value and always throws.
					If value = System.Windows.Forms.DrawMode.Normal Then
						Throw New ArgumentException(SR.GetString("LE_ArgumentException_173"))
					Else
						Me._drawMode = value
					End If
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetDrawMode()
			Me._drawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
		End Sub

		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property FormatString() As String
			Get
				Return Me._formatString
			End Get
			Set(value As String)
				If Not String.Equals(value, Me._formatString) Then
					Me._formatString = value
				End If
			End Set
		End Property
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetFormatString()
			Me._formatString = Nothing
		End Sub

		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property FormatProvider() As IFormatProvider
			Get
				Return Me._formatProvider
			End Get
			Set(value As IFormatProvider)
				If value IsNot Me._formatProvider Then
					Me._formatProvider = value
				End If
			End Set
		End Property
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetFormatProvider()
			Me._formatProvider = Nothing
		End Sub

		''' <summary>
		''' The object that handles creating and maintaining the MRU list of values 
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public Property MRUListProvider() As IMRUListProvider
			Get
				Return Me._mruListProvider
			End Get
			Set(value As IMRUListProvider)
				Me._mruListProvider = value
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property ValueListItems() As ValueListItemsCollection
			Get
				Return Me.GetValueListItems(True)
			End Get
		End Property


		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeValueListItems() As Boolean
			Return Not (Me._valueListItems Is Nothing) AndAlso Me._valueListItems.Count > 0
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetValueListItems()
			If Not (Me._valueListItems Is Nothing) Then
				Me._valueListItems.Clear()
			End If
		End Sub

		' This is just like the one on ComboBox/ListBox.
		'
		Public Function FindString( s As String ) As Integer
			Return Me.FindString( s, - 1 )
		End Function

		' Added an optimized route so the list doesn't get loaded
		' for simple find operations.
		'
		Public Function FindString( s As String, startIndex As Integer ) As Integer
			Dim origValIndex As Integer = -1
			If Not Me.DropDown Is Nothing Then
				Me.DropDown.VerifyItemsCollection()

				' The search starts after startIndex, so a start at or past the last item has
				' nothing left to search. Example: with 5 items, startIndex 4 returns -1 at once.
				' The returned index is a drop-down row, while the path without a drop-down
				' returns an item index.
				If startIndex > - 1 AndAlso startIndex >= (Me.ValueListItems.Count - 1) Then
					Return - 1
				End If

				Return Me.DropDown.FindString( s, startIndex )
			Else
				origValIndex = Me.InternalFindString( s, startIndex, False )
			End If

			Return origValIndex
		End Function

		Public Function FindByDataValue( dataValue As Object ) As ValueListItem
			Dim tempIndex As Integer = - 1
			Return Me.FindByDataValue( tempIndex, dataValue )
		End Function

		' This is just like the one on ComboBox/ListBox.
		'
		Public Function FindStringExact( s As String ) As Integer
			Return Me.FindStringExact( s, -1 )
		End Function

		' Added an optimized route so the list doesn't get loaded
		' for simple find operations.
		'
		Public Function FindStringExact( s As String, startIndex As Integer ) As Integer
			Dim origValIndex As Integer = -1
			If Not Me.DropDown Is Nothing Then
				Me.DropDown.VerifyItemsCollection()

				If startIndex > - 1 AndAlso startIndex >= (Me.ValueListItems.Count - 1) Then
					Return - 1
				End If

				Return Me.DropDown.FindStringExact( s, startIndex )
			Else
				origValIndex = Me.InternalFindString( s, startIndex, True )
			End If

			Return origValIndex
		End Function

		''' <summary>
		''' Returns the height of an item within the list. The only valid value for index
		''' is 0 if available (meaning the ItemHeight represents the height for all items in 
		''' the list).
		''' </summary>
		''' <param name="index"></param>
		''' <returns></returns>
		Public Function GetItemHeight( index As Integer ) As Integer
			' These calls go through DropDown, so they need an active owner.
			Return Me.DropDown.GetItemHeight( index )
		End Function

		''' <summary>
		''' Gets/Sets the item height of the value list drop-down (combobox/listbox).
		''' </summary>
		Public Property ItemHeight() As Integer
			Get
				' While a drop-down exists its live height wins. Before then the stored value, -1
				' until set, is returned.
				If Not Me._dropDown Is Nothing Then
					Return Me._dropDown.ItemHeight
				Else
					Return Me._itemHeight
				End If
			End Get
			Set(value As Integer)
				Me._itemHeight = value

				If Not Me._dropDown Is Nothing Then
					Me._dropDown.ItemHeight = value
				End If
			End Set
		End Property

		''' <summary>
		''' Given an item this method returns the text of that item. 
		''' </summary>
		''' <param name="item"></param>
		''' <returns></returns>
		Public Function GetItemText( item As Object ) As String
			Return Me.DropDown.GetItemText( item )
		End Function

		''' <summary>
		''' Ensures that the entries in the combo's list match the data in the
		''' collection.
		''' </summary>
		Public Sub ReSyncContents() 
			If Not Me._dropDown Is Nothing Then
				Me.LoadCombo(Me.DropDown)
			Else
				' Without a drop-down there is nothing to load, so only the item order is brought
				' up to date.
				Me.ValueListItems.SortItems()
			End If
		End Sub

		''' <summary>
		''' Sends the specified MouseEventArgs.Delta parameter value to the underlying ValueList.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Sub ProcessOnMouseWheel( args As System.Windows.Forms.MouseEventArgs )
			If Me._dropDown Is Nothing Then
				Return
			End If

			Me.DropDown.SendMouseWheelMessage( args )
		End Sub

		''' <summary>
		''' Indices here are drop-down rows. Example: with 3 MRU entries the last MRU row is 2 and
		''' the first regular row is 3.
		''' </summary>
		Friend Function IsLastMRUItem( index As Integer ) As Boolean
			Return (Me.HasMRUItems AndAlso index = (Me.MRUListProvider.MRUList.Count - 1))
		End Function

		Friend Function IsFirstNonMRUItem( index As Integer ) As Boolean
			Return (Me.HasMRUItems AndAlso index = Me.MRUListProvider.MRUList.Count)
		End Function

		Friend ReadOnly Property HasMRUItems() As Boolean
			Get
				Return Not (Me.MRUListProvider Is Nothing) AndAlso Me.MRUListProvider.SupportsMRUList AndAlso Me.MRUListProvider.MRUList.Count > 0
			End Get
		End Property

		''' <summary>
		''' Tests if item at the requested index is a MRU item or not.
		''' </summary>
		''' <param name="index"></param>
		''' <returns></returns>
		Friend Function IsMRUItem( index As Integer ) As Boolean
			Return Me.HasMRUItems AndAlso index > - 1 AndAlso index < Me.MRUListProvider.MRUList.Count
		End Function


		''' <summary>
		''' This returns -1 when there are no items, even if MRU entries exist. It returns 0 when
		''' there are items but no MRU rows, and otherwise the row of the last MRU entry.
		''' </summary>
		Friend Function GetLastMRUItemIndex() As Integer
			If Me.ValueListItems.Count > 0 Then
				If Not Me.HasMRUItems Then
					Return 0
				Else
					Return Me.MRUListProvider.MRUList.Count - 1
				End If
			End If
			Return - 1
		End Function


		''' <summary>
		''' Gets the Valuelist index if given the text in the ValueList
		''' </summary>
		''' <param name="text">ValueList item text whose Valuelist index is request</param>
		Friend Function GetValueListItemIndexFromText( text As String ) As Integer
			
			' Search in Valuelist items if current text is present
			For i As Integer = 0 To Me.ValueListItems.Count - 1
				If Me.ValueListItems( i ).DisplayString.Equals( text ) Then
					Return i
				End If
			Next i

			'No Row was found so return -1
			Return - 1
		End Function

		''' <summary>
		''' Fires the DrawValueListItem event.
		''' </summary>
		''' <param name="args">DrawValueListItemEventArgs instance passed to the handler.</param>
		Friend Sub FireDrawValueListItem( args As DrawValueListItemEventArgs )
			RaiseEvent DrawValueListItem( Me, args )
		End Sub

		''' <summary>
		''' Fires the ListChanged event.
		''' </summary>
		''' <param name="args">ValueListChangedEventArgs instance passed to the handler.</param>
		Friend Sub FireListChanged( args As ValueListChangedEventArgs )
			RaiseEvent ListChanged( Me, args )
		End Sub

		''' <summary>
		''' Performs processing in response to a list-level change.
		''' </summary>
		''' <param name="args"></param>
		Friend Sub OnListChanged( args As ValueListChangedEventArgs )
			' Invalidate any cached validation values, as they may be
			' different now.
			'
			Me.BumpContentsVersion()

			' Fire the event
			'
			Me.FireListChanged( args )
		End Sub


		''' <summary>
		''' Fires the MeasureValueListItem event.
		''' </summary>
		''' <param name="args">MeasureValueListItemEventArgs instance passed to the handler.</param>
		Friend Sub FireMeasureValueListItem( args As MeasureValueListItemEventArgs )
			RaiseEvent MeasureValueListItem( Me, args )
		End Sub

		Friend Sub ForceLoadCombo()
			Me.forceLoadComboFlag = True
		End Sub

		''' <summary>
		''' Determines whether any items in the ValueList has Images.
		''' </summary>
		Friend ReadOnly Property ItemHasImages() As Boolean
			Get
				' The scan runs only after the flag is raised, and it stops at the first item with
				' an image.
				If Me.recalcItemHasImages Then
					Me.recalcItemHasImages = False
					Me._itemHasImages = False
					For i As Integer = 0 To Me.ValueListItems.Count - 1
						If Not Me.ValueListItems( i ).Appearance.Image Is Nothing Then
							Me._itemHasImages = True
							Exit For
						End If
					Next i
				End If

				Return Me._itemHasImages
			End Get
		End Property

		Friend Sub SetDropDownFont( ByRef appData As AppearanceData )
			Dim oldCustomFont As Font = Me.customFont
			' CreateFont can yield Nothing, in which case the drop-down falls back to baseFont.
			Dim newCustomFont As Font = appData.FontData.CreateFont( Me.baseFont )

			' Minimize the font setting
			If Not (Me.customFont Is Nothing) AndAlso Me.customFont.Equals(newCustomFont) Then
				If Not newCustomFont Is Nothing Then
					' The new font equals the current one, so it is discarded and the drop-down
					' keeps the font it already has.
					newCustomFont.Dispose()
				End If

				Return
			End If

			Me.customFont = newCustomFont

			If Not (Me.customFont Is Nothing) Then
				Me.DropDown.Font = Me.customFont
			Else
				Me.DropDown.Font = Me.baseFont
			End If

			' The old font is disposed only after the drop-down has switched fonts, so the
			' drop-down never holds a disposed font. This list owns customFont; baseFont belongs
			' to the drop-down and is never disposed here.
			If Not (oldCustomFont Is Nothing) Then
				oldCustomFont.Dispose()
			End If

		End Sub

		Private Function InternalFindString( s As String, startIndex As Integer, [exact] As Boolean ) As Integer
			' Return if no entries are present.
			If 0 = Me.ValueListItems.Count Then
				Return - 1
			End If
			' Matching begins one past startIndex, so -1 searches from the first item.
			Dim begIndex As Integer = startIndex + 1
			If begIndex >= Me.ValueListItems.Count Then
				Return - 1
			End If
			Dim item As ValueListItem = Nothing
			Dim itmStr As String = Nothing
			' compare the given text with the text of each item after the start index
			For i As Integer = begIndex To Me.ValueListItems.Count - 1
				item = Me.ValueListItems(i)
				itmStr = item.DisplayString
				' Exact compares whole strings with case sensitivity under the current culture;
				' otherwise the text is matched case-insensitively as a prefix of the item's text.
				' Example: "ab" matches "AB" and "abc" when not exact.
				Dim retVal As Integer
				If [exact] Then
					retVal = String.Compare( s, itmStr, False, CultureInfo.CurrentCulture )
				Else
					retVal = String.Compare( s, 0, itmStr, 0, If(s Is Nothing, 0, s.Length), True, CultureInfo.CurrentCulture )
				End If
				If retVal = 0 Then
					Return i
				End If
			Next i
			' if the item is not found then return -1
			Return - 1
		End Function
		Protected Overridable Sub GetObjectData( info As SerializationInfo, context As StreamingContext )
		End Sub
		Protected Overridable Sub OnDeserialization( sender As Object )

		End Sub
		Private Shared ReadOnly defaultDropDownListWidth As Int32 = -1
		Private Shared ReadOnly defaultDropDownListAlignment As DropDownListAlignment = Infragistics.Win.DropDownListAlignment.Right
		Private Shared ReadOnly defaultMaxDropDownItems As Int32 = 8


		#Region "ValueListTypeConverter Class"
		''' <summary>
		''' Type converter for ValueList object
		''' </summary>
		Public NotInheritable Class ValueListTypeConverter
			Inherits ExpandableObjectConverter

			Public Overrides Function CanConvertTo( context As ITypeDescriptorContext, destinationType As Type ) As Boolean
				If destinationType Is GetType( System.ComponentModel.Design.Serialization.InstanceDescriptor ) Then
					Return True
				End If
				Return MyBase.CanConvertTo( context, destinationType )
			End Function

			Public Overrides Function ConvertTo( context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As Type ) As Object
				If destinationType Is Nothing Then
					Throw New ArgumentNullException( SR.GetString("LE_ArgumentNullException_173") )
				End If

				If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) AndAlso TypeOf value Is ValueList Then
					Dim vl As ValueList = DirectCast(value, ValueList)
					Dim type As System.Type = value.[GetType]()
					' The runtime type is used, so a derived list needs its own Int32 constructor;
					' without one the base conversion is used. isComplete is False, so the list's
					' other properties are serialized separately after construction.
					Dim ci As ConstructorInfo = type.GetConstructor( New Type() {GetType( System.Int32 )} )

					If Not ci Is Nothing Then
						Return New InstanceDescriptor(ci, New Object() {vl._internalID}, False)

					End If
				End If

				Return MyBase.ConvertTo(context, culture, value, destinationType)
			End Function

		End Class

		#End Region


		#Region "ValueListBindableAttribute Class"
		''' <summary>
		''' Attribute that indicates whether a type can bind to a ValueList property.
		''' </summary>
		<AttributeUsage( System.AttributeTargets.Class )>  _
		Public Class ValueListBindableAttribute
			Inherits System.Attribute


			Public Sub New( bindable As Boolean )
				Me._bindable = bindable
			End Sub

			Private _bindable As Boolean
			Public ReadOnly Property Bindable() As Boolean
				Get
					Return Me._bindable
				End Get
			End Property
		End Class

		#End Region
	End Class

	#End Region

End Namespace
