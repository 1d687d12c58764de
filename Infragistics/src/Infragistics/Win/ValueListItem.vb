#Region "Imports"

Imports System.Runtime.Serialization
Imports System.Drawing.Design
Imports System.ComponentModel.Design.Serialization
Imports System.ComponentModel
Imports System.Reflection

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization


#End Region ' Imports

Namespace Infragistics.Win


#Region "ValueListItem Class"

	''' <summary>
	''' Represents a ValueListItem object.
	''' </summary>
	<Serializable(), TypeConverter(GetType(ValueListItem.ValueListItemTypeConverter))> _
	Public Class ValueListItem

		Inherits Infragistics.Shared.SubObjectBase
		Implements ISerializable


		Private m_valueList As ValueList = Nothing
		Private m_displayText As String = Nothing
		Private m_dataValue As Object = Nothing
		Private m_appearanceHolder As AppearanceHolder = Nothing

		''' <param name="valueList">Passing nothing implies that this value list is not bound
		''' to any value list object.</param>
		Friend Sub New(ByVal valueList As ValueList)
			Me.m_valueList = valueList
		End Sub

		''' <summary>
		''' Creates a ValueListItem with no specfic product or owner. For internal use only.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Sub New()
		End Sub

		Friend Sub InitValueList(ByVal valueList As ValueList)
			Me.m_valueList = valueList

			' The item must already have a value list when it holds an appearance, because
			' Appearances is read from it.
			If Me.HasAppearance AndAlso Not Me.m_valueList.Appearances Is Nothing Then
				Me.m_appearanceHolder.Collection = Me.m_valueList.Appearances

				AddHandler Me.m_appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If
		End Sub

		Friend Sub InitAppearanceHolders() ' for DeSerialization
			If Not Nothing Is Me.m_valueList AndAlso Not Nothing Is Me.m_appearanceHolder Then
				Me.m_appearanceHolder.Collection = Me.m_valueList.Appearances
			End If
		End Sub

		''' <summary>
		''' Returns the ValueList object to which the Item belongs.
		''' </summary>
		<Browsable(False)> _
		Public ReadOnly Property ValueList() As ValueList
			Get
				Return Me.m_valueList
			End Get
		End Property

		Friend Sub InitializeFrom(ByVal source As ValueListItem)
			If source.HasAppearance Then
				' The holder is cloned, not shared with the source.
				Me.m_appearanceHolder = source.m_appearanceHolder.Clone()
			End If

			' The property setters are used, so copying raises the usual change notifications.
			Me.DataValue = source.m_dataValue
			Me.DisplayText = source.m_displayText

			' Tag is copied only when the source would serialize it.
			If source.ShouldSerializeTag() Then
				Me.tagValue = source.Tag
			End If
		End Sub

		''' <summary>
		''' Returns or sets the text to be displayed in the dropdown.
		''' </summary>
		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ValueListItem_P_DisplayText"), Localizable(True)> _
		Public Property DisplayText() As String
			Get
				Return Me.m_displayText
			End Get
			Set(ByVal Value As String)
				' The field changes before the notification is raised. A handler that reads
				' DisplayText during the call sees the new text.
				If Not String.Equals(Me.m_displayText, Value) Then
					Me.m_displayText = Value
					Me.NotifyPropChange(ValueListPropIds.DisplayText)
				End If


				Me.m_displayText = Value
			End Set
		End Property

		' --------------------------------------------------------------------------------
		Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
			If Me.ShouldSerializeAppearance() Then
				Utils.SerializeProperty(info, "AppearanceHolder", Me.m_appearanceHolder)
			End If
			If Me.ShouldSerializeDataValue() Then
				Utils.SerializeObjectProperty(info, "DataValue", Me.DataValue)
			End If
			If Me.ShouldSerializeDisplayText() Then
				Utils.SerializeProperty(info, "DisplayText", Me.DisplayText)
			End If
			Me.SerializeTag(info)

			' Derived classes add their entries after the base entries.
			Me.GetObjectData(info, context)
		End Sub

		''' <summary>
		''' The value list is not restored. An owner must call InitValueList or
		''' InitAppearanceHolders afterwards to reconnect the appearance collection. Entries are
		''' matched by name, so their order does not matter and unknown names are ignored.
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			Me.m_valueList = Nothing
			Dim en As SerializationInfoEnumerator = info.GetEnumerator()

			Do While en.MoveNext()
				Dim serEntry As SerializationEntry = en.Current

				Select Case serEntry.Name
					Case "AppearanceHolder"
						Me.m_appearanceHolder = CType(Utils.DeserializeProperty(serEntry, GetType(AppearanceHolder), Me.m_appearanceHolder), AppearanceHolder)
					Case "DataValue"
						Me.DataValue = Utils.DeserializeObjectProperty(serEntry)
					Case "DisplayText"
						Me.DisplayText = CType(Utils.DeserializeProperty(serEntry, GetType(String), Me.m_displayText), String)
					Case ValueListItem.TagSerializationName
						Me.DeserializeTag(serEntry)
				End Select
			Loop
		End Sub

		''' <summary>
		''' Returns or sets the value associated with the item.
		''' </summary>
		''' <seealso cref="ValueList.ValueListItems"/>
		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ValueListItem_P_DataValue")> _
		<TypeConverter(GetType(Infragistics.Shared.PrimitiveTypeConverter))> _
		<Editor(GetType(Infragistics.Shared.PrimitiveTypeUITypeEditor), GetType(UITypeEditor))> _
		Public Property DataValue() As Object
			Get
				Return Me.m_dataValue
			End Get
			Set(ByVal Value As Object)
				' Unlike DisplayText, this notifies on every assignment, even when the value is
				' unchanged.
				Me.m_dataValue = Value
				Me.NotifyPropChange(ValueListPropIds.DataValue)
			End Set
		End Property
		Protected Function ShouldSerializeDataValue() As Boolean
			' Values that fail this check are left out of the stream and come back as Nothing.
			Return Utils.IsSafelySerializable(Me.m_dataValue)
		End Function

		''' <summary>
		''' Resets the DataValue property.
		''' </summary>
		Public Sub ResetDataValue()
			' Unlike the setters, the reset methods for DataValue and DisplayText raise no
			' notification.
			Me.m_dataValue = Nothing
		End Sub

		Protected Function ShouldSerializeDisplayText() As Boolean
			Return Not Nothing Is Me.m_displayText
		End Function

		''' <summary>
		''' Resets the DisplayText property.
		''' </summary>
		Public Sub ResetDisplayText()
			Me.m_displayText = Nothing
		End Sub

		' ----------------------------------------------------------------------------------------------

		Friend ReadOnly Property DisplayString() As String
			Get
				Dim text As String = Nothing
				Dim displayStyle As ValueListDisplayStyle

				' if the item doesn't have a ValueList, then the display text is used.
				'
				If Not Nothing Is Me.m_valueList Then
					displayStyle = Me.m_valueList.DisplayStyle
				Else
					displayStyle = ValueListDisplayStyle.DisplayText
				End If

				' if the style is said to be automatic, then
				' we try to use DisplayText or the DataValue if no DisplayText
				' has been set.
				'
				If ValueListDisplayStyle.Default = displayStyle Then
					If Me.DisplayText Is Nothing OrElse 0 = Me.DisplayText.Length Then
						displayStyle = ValueListDisplayStyle.DataValue
					Else
						displayStyle = ValueListDisplayStyle.DisplayText
					End If
				End If

				' get the String from the appropriate display style
				'
				If ValueListDisplayStyle.DisplayText = displayStyle OrElse ValueListDisplayStyle.DisplayTextAndPicture = displayStyle Then
					text = Me.DisplayText
				ElseIf ValueListDisplayStyle.DataValue = displayStyle OrElse ValueListDisplayStyle.DataValueAndPicture = displayStyle Then
					If Not Nothing Is Me.DataValue Then
						If Not Nothing Is Me.ValueList Then
							text = Utils.ConvertToString(Me.DataValue, Me.ValueList.FormatString, Me.ValueList.FormatProvider)
						Else
							text = CStr(Utils.ConvertValue(Me.DataValue, GetType(String), True))
						End If
					End If
				End If

				' paranoid check to make sure we have something to draw
				'
				If Nothing Is text Then
					text = String.Empty
				End If

				Return text
			End Get
		End Property

		Friend ReadOnly Property DisplayPicture() As Boolean
			Get
				' This needs an owning ValueList and throws on an unowned item.
				Dim displayStyle As ValueListDisplayStyle = Me.ValueList.DisplayStyle

				Return displayStyle = ValueListDisplayStyle.DataValueAndPicture OrElse _
					displayStyle = ValueListDisplayStyle.DisplayTextAndPicture OrElse _
					displayStyle = ValueListDisplayStyle.Picture
			End Get
		End Property

		Friend Function DoesTextMatch(ByVal testString As String, ByVal [partial] As Boolean) As Boolean
			If Nothing Is testString Then
				Return False
			End If

			' Only a Nothing DisplayText falls back to the DataValue text. An empty DisplayText
			' stays empty, unlike the Default style in DisplayString.
			Dim text As String = Me.m_displayText
			If Nothing Is text Then
				If Not Nothing Is Me.ValueList Then
					text = Utils.ConvertToString(Me.DataValue, Me.ValueList.FormatString, Me.ValueList.FormatProvider)
				Else
					text = CStr(Utils.ConvertValue(Me.DataValue, GetType(String), True))
				End If
			End If

			If Not [partial] Then
				Return 0 = String.Compare(testString, text, True, System.Globalization.CultureInfo.CurrentCulture)
			End If

			Dim m As Integer = testString.Length
			Dim n As Integer = text.Length

			' In partial mode an empty test string matches only an empty item text.
			If 0 = m AndAlso 0 <> n Then
				Return False
			End If

			If m = n Then
				Return Me.DoesTextMatch(testString, False)
			ElseIf m < n Then
				Return 0 = String.Compare(text, 0, testString, 0, m, True, System.Globalization.CultureInfo.CurrentCulture)
			End If

			Return False
		End Function

		' ---------------------------------------------------------------------------
		''' <summary>
		''' Compares the given argument with this DataValue.  A boolean 
		''' value will be returned indicating a match in values.
		''' </summary>
		''' <param name="testValue"></param>
		''' <returns></returns>
		Friend Function DoesDataValueMatch(ByVal testValue As Object) As Boolean
			' if the object has no valuelist then don't bother checking for null values
			'
			If Not Nothing Is Me.ValueList AndAlso Not Nothing Is Me.ValueList.ValueListItems Then
				' If the list holds no null data values, Nothing and DBNull never match any item.
				' This happens before the reference test, so it applies even when the item's own
				' value is null.
				If Not Me.ValueList.ValueListItems.HasNullDataValues Then
					If Nothing Is testValue OrElse testValue Is DBNull.Value Then
						Return False
					End If
				End If
			End If

			' A shared reference matches. This also covers both values being Nothing.
			If testValue Is Me.m_dataValue Then
				Return True
			End If

			' Test to see if we're nulls, but aren't the same object and
			' don't do anything with that.
			'
			If (Nothing Is testValue) <> (Nothing Is Me.m_dataValue) Then
				Return False
			End If

			If (TypeOf testValue Is DBNull) <> (TypeOf Me.m_dataValue Is DBNull) Then
				Return False
			End If

			' Both values are non-Nothing here. Values of the same runtime type are compared only
			' by Equals, with no string fallback.
			If Me.m_dataValue.GetType() Is testValue.GetType() Then
				Return Me.m_dataValue.Equals(testValue)
			End If

			Dim thisString As String = Nothing
			Dim testString As String = Nothing

			' Values of different types match when their string forms are equal. For example,
			' Integer 5 and String "5" match under the default formatting. The final comparison is
			' case-sensitive.
			If Not Nothing Is Me.ValueList Then
				thisString = Utils.ConvertToString(Me.m_dataValue, Me.ValueList.FormatString, Me.ValueList.FormatProvider)
				testString = Utils.ConvertToString(testValue, Me.ValueList.FormatString, Me.ValueList.FormatProvider)
			Else
				thisString = CStr(Utils.ConvertValue(Me.m_dataValue, GetType(String), True))
				testString = CStr(Utils.ConvertValue(testValue, GetType(String), True))
			End If

			Return thisString.Equals(testString)
		End Function

		''' <summary>
		''' Provides access to a set of attributes objects that determine
		''' a ValueListItem's appearance.
		''' </summary>

		<LocalizedCategory("LC_Appearance"), _
		LocalizedDescription("LD_ValueListItem_P_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Appearance() As AppearanceBase
			Get
				' Reading Appearance allocates a holder, so only HasAppearance tells whether an
				' appearance exists without creating one.
				If Me.m_appearanceHolder Is Nothing Then
					Me.m_appearanceHolder = New AppearanceHolder()
					AddHandler Me.m_appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				' The holder is repointed at the list's shared Appearances on every read.
				If Not Nothing Is Me.m_valueList AndAlso Not Nothing Is Me.m_valueList.Appearances Then
					Me.m_appearanceHolder.Collection = Me.m_valueList.Appearances
				End If

				Return Me.m_appearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				' Assigning the appearance that is already set does nothing and raises no
				' notification.
				If Me.m_appearanceHolder Is Nothing OrElse Not Me.m_appearanceHolder.HasAppearance OrElse Me.m_appearanceHolder.Appearance IsNot Value Then
					If Me.m_appearanceHolder Is Nothing Then
						Me.m_appearanceHolder = New AppearanceHolder()
						AddHandler Me.m_appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					If Not Nothing Is Me.m_valueList AndAlso Not Nothing Is Me.m_valueList.Appearances Then
						Me.m_appearanceHolder.Collection = Me.m_valueList.Appearances
					End If


					Me.m_appearanceHolder.Appearance = Value

					Me.NotifyPropChange(ValueListPropIds.Appearance, Nothing)
				End If
			End Set
		End Property

		''' <summary>
		''' Returns true if the object's appearance has been allocated.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property HasAppearance() As Boolean
			Get
				Return Not Me.m_appearanceHolder Is Nothing AndAlso Me.m_appearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeAppearance() As Boolean
			Return Me.HasAppearance AndAlso Me.m_appearanceHolder.ShouldSerialize()
		End Function

		''' <summary>
		''' Resets the Appearance property.
		''' </summary>
		Public Sub ResetAppearance()
			If Me.HasAppearance Then
				Me.m_appearanceHolder.Reset()

				Me.NotifyPropChange(ValueListPropIds.Appearance)
			End If
		End Sub
		' ----------------------------------------------------------------------------------------------

		' ----------------------------------------------------------------------------------------------
		Protected Friend Function ShouldSerialize() As Boolean

			' Tag is not considered here, so an item with only a Tag reports nothing to serialize.
			If Me.ShouldSerializeAppearance() _
				OrElse Me.ShouldSerializeDataValue() _
				OrElse Me.ShouldSerializeDisplayText() _
				Then
				Return True
			End If

			Return False
		End Function


		Public Sub Reset()
			' Only the appearance reset notifies listeners.
			Me.ResetAppearance()
			Me.ResetDataValue()
			Me.ResetDisplayText()
		End Sub

		' ----------------------------------------------------------------------------------------------

		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
			' Any sub-object change whose id is Image marks the list to recompute whether items
			' have images, whatever its source.
			If Not Nothing Is Me.ValueList AndAlso CType(propChange.PropId, AppearancePropIds) = AppearancePropIds.Image Then
				Me.ValueList.recalcItemHasImages = True
			End If

			' Check to see if the message we got was passed from
			' the subordinate Appearance object that we
			' created and if so pass the notification up
			'
			If Me.HasAppearance AndAlso Me.m_appearanceHolder.RootAppearance Is propChange.Source Then
				Me.NotifyPropChange(ValueListPropIds.Appearance, propChange)
			End If

		End Sub

		Protected Overrides Sub OnDispose()
			' dispose of the appearanceHolder, if necessary
			'

			If Not Nothing Is Me.m_appearanceHolder Then
				' The handler is removed before Reset, so anything the holder raises while
				' resetting is not forwarded to this item.
				RemoveHandler Me.m_appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.m_appearanceHolder.Reset()
				Me.m_appearanceHolder = Nothing
			End If

			MyBase.OnDispose()
		End Sub

		Public Overrides Function ToString() As String
			Return Me.DisplayString
		End Function

		Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			' For derived classes to override.
		End Sub

		''' <summary>
		''' Type converter for <see cref="Infragistics.Win.ValueListItem"/> type.
		''' </summary>
		Public NotInheritable Class ValueListItemTypeConverter
			Inherits ExpandableObjectConverter

			''' <summary>
			''' Default constructor. Creates an instance of ValueListItemTypeConverter.
			''' </summary>
			Public Sub New()
				MyBase.New()
			End Sub

			Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
				If destinationType Is GetType(InstanceDescriptor) Then
					Return True
				End If

				Return MyBase.CanConvertTo(context, destinationType)
			End Function


			Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
				If destinationType Is Nothing Then
					Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_173"))
				End If

				If destinationType Is GetType(InstanceDescriptor) AndAlso TypeOf value Is ValueListItem Then

					Dim objectType As Type = value.GetType()

					Dim ci As ConstructorInfo
					' Only a public parameterless constructor is looked up. With isComplete False,
					' the designer emits New() and then sets the properties separately. Types
					' without such a constructor fall back to the base conversion.
					ci = objectType.GetConstructor(New Type() {})

					If Not Nothing Is ci Then
						Return New InstanceDescriptor(ci, New Object() {}, False)
					End If
				End If

				Return MyBase.ConvertTo(context, culture, value, destinationType)
			End Function
		End Class
	End Class

#End Region ' ValueListItem Class

End Namespace
