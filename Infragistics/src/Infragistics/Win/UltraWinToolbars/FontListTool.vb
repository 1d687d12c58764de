#Region "Namespaces"

Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Reflection
Imports System.Runtime.Serialization
Imports Infragistics.Shared.Serialization

#End Region ' Namespaces

Namespace Infragistics.Win.UltraWinToolbars

#Region "FontListMruItemsCollection"

	#Region "FontListMruItemsCollection Class"

	''' <summary>
	''' A collection of <see cref="FontListTool"/> most recently used (MRU) items.
	''' </summary>
	<Serializable()> _
	Public Class FontListMruItemsCollection
		Inherits Infragistics.Shared.SubObjectsCollectionBase
        Implements ISerializable


		#Region "MemberVars"

		''' <summary>
		''' Floor for the list's initial capacity. Deserialization can raise it to the saved Count
		''' but never lowers it: a saved Count of 12 gives 12, a saved Count of 3 keeps 5.
		''' </summary>
		Private initialCapacityValue As Integer = 5
		Private owningFontListTool As FontListTool = Nothing

		#End Region ' MemberVars

		#Region "Constructor"

		Public Sub New(ByVal fontListTool As FontListTool)
			Me.owningFontListTool = fontListTool
		End Sub

        ''' <summary>
        ''' Used for deserialization.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Get the enumerator for the SerializationInfo object's properties.
            Dim enumerator As System.Runtime.Serialization.SerializationInfoEnumerator = info.GetEnumerator()
            Dim oneItem As FontListMruItemsCollection.FontListMruItem

            ' Enumerate through the properties
            Do While enumerator.MoveNext()
                Dim oneEntry As SerializationEntry = enumerator.Current

                ' Items are recognized by entry type, not by name, so the index names written by
                ' GetObjectData are never parsed.
                If oneEntry.ObjectType Is GetType(FontListMruItemsCollection.FontListMruItem) Then
                    oneItem = CType( _
                        Utils.DeserializeProperty(oneEntry, GetType(FontListMruItemsCollection.FontListMruItem), Nothing), _
                        FontListMruItemsCollection.FontListMruItem)

                    ' Skip it if we don't have an object
                    If oneItem IsNot Nothing Then
                        Me.InternalAdd(oneItem)
                    End If
                Else
                    Select Case oneEntry.Name
                        Case "Count"
                            ' Count only sizes the list; the items themselves come from the item
                            ' entries.
                            Me.initialCapacityValue = Math.Max(Me.initialCapacityValue, DirectCast(Utils.DeserializeProperty(oneEntry, GetType(Int32), Me.initialCapacityValue), Integer))

                        Case TagSerializationName
                            Me.DeserializeTag(oneEntry)
                    End Select
                End If
            Loop
        End Sub

        ''' <summary>
        ''' Writes Count, then each item under its index as the entry name ("0", "1", ...), then the
        ''' Tag.
        ''' </summary>
        Private Sub ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
            Utils.SerializeProperty(info, "Count", Me.Count)
            For i As Integer = 0 To Me.Count - 1
                Utils.SerializeProperty(info, i.ToString(), Me.Item(i))
            Next i

            Me.SerializeTag(info)
        End Sub

        #End Region ' Constructor

        #Region "Properties Public"

        ''' <summary>
		''' Gets or sets all of the items in the collection.
		''' </summary>
		''' <value>Returns/sets an array of strings containing all of the items in the collection.</value>
		''' <remarks>
		''' <para class="body">Setting this property clears the collection and adds the strings in the array to the collection.</para>
		''' </remarks>
		Public Overrides Property All() As Object()
			Get
				' CreateArray returns a String array typed as Object(), so only strings can be
				' stored in it.
				Dim args As Object() = CreateArray()

				For i As Integer = 0 To Me.Count - 1
					args(i) = Me(i)
				Next i
				Return args
			End Get
			Set(ByVal Value As Object())
				' Clear raises its own MruItems notification before the new items are added. A
				' null or empty array leaves the collection empty.
				Me.Clear()
				If (Value IsNot Nothing AndAlso Value.Length > 0) Then
					Me.AddRange(Value)
				End If
			End Set
        End Property

        ''' <summary>
        ''' Returns the string at the specified index.
        ''' </summary>
        ''' <param name="index">An integer specifying the index of the string to return.</param>
		Default Public ReadOnly Property Item(ByVal index As Integer) As String
			Get
                ' Item text comes from FontListMruItem.ToString.
                Return MyBase.GetItem(index).ToString()
			End Get
        End Property

        #End Region ' Properties Public

        #Region "Properties Internal"

        #Region "InitialCapacity"

        ''' <summary>
        ''' Gets the initial un-doubled amount of space to allocate in the list for elements.
        ''' </summary>
        Protected Overrides ReadOnly Property InitialCapacity() As Integer
            Get
                Return initialCapacityValue
            End Get
        End Property

        #End Region ' InitialCapacity

        #Region "IsReadOnly"

        ''' <summary>
		''' Determines if the collection can be modified.
		''' </summary>
		Public Overrides ReadOnly Property IsReadOnly() As Boolean
			Get
				Return False
			End Get
        End Property

        #End Region 'IsReadOnly 

        #Region "FontListTool"
        Public ReadOnly Property FontListTool() As FontListTool
            Get
                Return Me.owningFontListTool
            End Get
        End Property
        #End Region 'FontListTool

		#End Region 'Properties Internal

		#Region "Methods Public"

		#Region "Add"

		''' <summary>
		''' Adds an item that must be a <see cref="FontListMruItem"/>. Use <see cref="Add(String)"/> to add a font name.
		''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
		Public Overloads Function Add(ByVal obj As Object) As Integer
			' Only FontListMruItem instances are accepted here; a plain string must go through
			' Add(String). A null argument raises ArgumentException, not ArgumentNullException.
			If (obj Is Nothing) Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_6"))
			End If

			Dim item As FontListMruItemsCollection.FontListMruItem = TryCast(obj, FontListMruItemsCollection.FontListMruItem)

			If item Is Nothing Then
				Throw New ArgumentException(SR.GetString("LER_Exception_3", obj.GetType().Name))
			End If

			Return Me.InternalAdd(item)
		End Function

		''' <summary>
		''' Adds an item to the collection.
		''' </summary>
		''' <param name="fontListMruItem">A String representing the font name to be added to the MRU list.</param>
		''' <returns>Returns an integer specifying the added item's index in the collection.</returns>
		Public Overloads Function Add(ByVal fontListMruItem As String) As Integer
			If (fontListMruItem Is Nothing) Then
				Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_17"))
			End If

			' There is no duplicate check. A name already in the list is appended again at the
			' end, and an empty string is accepted.
			Dim item As FontListMruItemsCollection.FontListMruItem = New FontListMruItemsCollection.FontListMruItem(fontListMruItem)

			Return Me.InternalAdd(item)
		End Function

		#End Region 'Add

		#Region "AddRange"

		''' <summary>
		''' Adds the elements of a collection to the end of the collection. 
		''' </summary>
		''' <param name="c">An System.Collections.ICollection representing the strings to be added to the MRU list.
		''' The collection cannot be null and cannot contain null elements.</param>
		Public Sub AddRange(ByVal c As ICollection)
			If c Is Nothing Then
				Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_17"))
			End If

			If c.Count < 1 Then
				Return
			End If

            ' All items are built before any is added. A null element throws with the collection
            ' unchanged, and non-string elements are stored by their ToString text.
            Dim items(c.Count - 1) As FontListMruItemsCollection.FontListMruItem
            Dim i As Integer = 0

            For Each o As Object In c
                If o Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_17"))
                Else
                    items(i) = New FontListMruItemsCollection.FontListMruItem(o.ToString())
                    i += 1
                End If
            Next

			' Adds the whole range directly to the list, so one MruItems notification is raised
			' instead of one per item.
			Me.List.AddRange(items)

            Me.NotifyPropChange(PropertyIds.MruItems)
        End Sub

		#End Region ' AddRange

		#Region "Clear"

		''' <summary>
		''' Removes all items from the collection.
		''' </summary>
		Friend Sub Clear()
			Me.InternalClear()

            Me.NotifyPropChange(PropertyIds.MruItems)
        End Sub

		#End Region 'Clear

		#Region "CopyTo"

		''' <summary>
		''' Copies the collection of items to an array.
		''' </summary>
		''' <param name="array">The one-dimensional array that is the destination of the elements copied from the collection. 
		''' The array must have zero-based indexing.</param>
		''' <param name="arrayIndex">An integer representing the zero-based index into the array at which copying begins.</param>
        Public Overloads Sub CopyTo(ByVal array() As String, ByVal arrayIndex As Integer)
            ' Copies a snapshot taken from All. The target must have room for Count elements from
            ' arrayIndex, otherwise Array.CopyTo throws.
            Dim items() As Object = Me.All
            items.CopyTo(array, arrayIndex)
        End Sub

		''' <summary>
		''' Copies the collection of items to an array.
		''' </summary>
		''' <param name="array">The one-dimensional array that is the destination of the elements copied from the collection. 
		''' The array must have zero-based indexing.</param>
		''' <param name="arrayIndex">An integer representing the zero-based index into the array at which copying begins.</param>
        Public Overrides Sub CopyTo(ByVal array As Array, ByVal arrayIndex As Integer)
            Dim items() As Object = Me.All
            items.CopyTo(array, arrayIndex)
        End Sub

		#End Region 'CopyTo

		#End Region ' Methods Public

		#Region "Methods Protected"

        Protected Overrides Function CreateArray() As Object()
            ' An upper bound of Count - 1 gives a zero-length array when the collection is empty.
            Return New String(Me.Count - 1) {}
        End Function


        #End Region ' Methods Protected

        #Region "Methods Internal"

        ''' <summary>
        ''' Gets an enumerator that can be used to loop through the MRU items in the collection.
        ''' </summary>
        Public Function GetEnumerator() As FontListMruItemEnumerator
            Return New FontListMruItemEnumerator(Me)
        End Function

        ''' <summary>
		''' Removes the items at the specified index.
		''' </summary>
		''' <param name="index">A zero based integer specifying the index of the item to be removed.</param>
		Public Sub RemoveAt(ByVal index As Integer)
			' An out-of-range index raises ArgumentException rather than
			' ArgumentOutOfRangeException.
			If index >= Me.Count OrElse index < 0 Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_8"))
			End If

			Me.InternalRemove(index)

            Me.NotifyPropChange(PropertyIds.MruItems)
        End Sub

        ''' <summary>
        ''' Every single add raises an MruItems notification.
        ''' </summary>
        Friend Overloads Function InternalAdd(ByVal fontListMruItem As FontListMruItemsCollection.FontListMruItem) As Integer
            Dim index As Integer = MyBase.InternalAdd(fontListMruItem)

            Me.NotifyPropChange(PropertyIds.MruItems)

            Return index
        End Function

        #End Region ' Methods Internal

        #Region "Methods Overridden"

        #Region "OnDispose"

        ''' <summary>
        ''' Clears without raising a notification, unlike Clear.
        ''' </summary>
        Protected Overrides Sub OnDispose()
			Me.InternalClear()
		End Sub

		#End Region 'OnDispose

		#End Region ' Methods Overridden

        #Region "Enumerator Class"

        ''' <summary>
        ''' An object that can enumerate elements in the collection.
        ''' </summary>
        Public Class FontListMruItemEnumerator
            Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

            Public Sub New(ByVal fontListMruItems As FontListMruItemsCollection)
                MyBase.New(fontListMruItems)
            End Sub

            Public ReadOnly Property Current() As String
                Get
                    ' Goes through the IEnumerator implementation and returns the item's text.
                    Return CType(Me, IEnumerator).Current.ToString()
                End Get
            End Property

        End Class 'FontListMruItemEnumerator

        #End Region ' Enumerator Class

        #Region "FontListTool.FontListMruItem Class"

        ''' <summary>
        ''' A Class representing an item in the collection.
        ''' </summary>
        Public Class FontListMruItem
            Inherits Infragistics.Shared.SubObjectBase
            Implements ISerializable


            #Region "MemberVars"

            Private itemTextValue As String = String.Empty

            #End Region ' MemberVars

            #Region "Constructor"

            Friend Sub New(ByVal itemText As String)
                Me.itemTextValue = itemText
            End Sub

            ''' <summary>
            ''' Used for deserialization.
            ''' </summary>
            Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
                ' Get the enumerator for the SerializationInfo object's properties.
                Dim enumerator As System.Runtime.Serialization.SerializationInfoEnumerator = info.GetEnumerator()

                ' Enumerate through the properties
                Do While enumerator.MoveNext()
                    Dim oneEntry As SerializationEntry = enumerator.Current

                    Select Case oneEntry.Name
                        Case "ItemText"
                            Me.itemTextValue = DirectCast(Utils.DeserializeProperty(oneEntry, GetType(String), Me.itemTextValue), String)
                    End Select
                Loop
            End Sub

            Private Sub ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
                ' Empty text is not written. On load the field keeps its String.Empty default, so
                ' both Nothing and "" come back as "".
                If Me.itemTextValue IsNot Nothing AndAlso Me.itemTextValue.Length > 0 Then
                    Utils.SerializeProperty(info, "ItemText", Me.itemTextValue)
                End If
            End Sub

            #End Region ' Constructor

            #Region "Properties"

            ''' <summary>
            ''' Returns the item's string.
            ''' </summary>
            Public ReadOnly Property ItemText() As String
                Get
                    Return Me.itemTextValue
                End Get
            End Property

            #End Region ' Properties

            #Region "ToString"

            ''' <summary>
            ''' Returns the item's string.
            ''' </summary>
            Public Overrides Function ToString() As String
                Return Me.itemTextValue
            End Function

            #End Region 'ToString 

        End Class ' FontListMruItem Class

        #End Region ' FontListTool.FontListMruItem Class

    End Class ' FontListMruItemsCollection Class

    #End Region ' FontListMruItemsCollection Class

#End Region 'FontListMruItemsCollection

#Region "FontListTool"

	''' <summary>
	''' Represents an <see cref="ComboBoxTool"/> that displays a list of font names in a <see cref="UltraWinEditors.FontNameEditor"/>.
	''' </summary>
	''' <remarks>
	''' <p class="body">
	''' The <see cref="FontListTool"/> is a specialized combo box that acts similarly to the <b>Font Combo Box</b> found in many of the Office applications.
	''' Its value list comes from the font editor of the owning <see cref="UltraToolbarsManager"/> (<see cref="UltraToolbarsManager.FontEditor"/>).
	''' </p>
	''' </remarks>
	<Serializable()> _
	<TypeConverter(GetType(FontListTool.FontListToolConverter))> _
    Public Class FontListTool
        Inherits ComboBoxTool
        Implements ISerializable


        #Region "MemberVars"

        ''' <summary>
        ''' Holds a deserialized collection until Initialize moves it into the extra shared props.
        ''' Initialize then sets this field back to Nothing.
        ''' </summary>
        Private serializedMruItems As FontListMruItemsCollection = Nothing

        #End Region ' MemberVars

        #Region "Constructor"

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        ''' <summary>
        ''' Used for serialization.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            ' Get the enumerator for the SerializationInfo object's properties.
            Dim enumerator As System.Runtime.Serialization.SerializationInfoEnumerator = info.GetEnumerator()

            ' Enumerate through the properties
            Do While enumerator.MoveNext()
                Dim oneEntry As SerializationEntry = enumerator.Current

                Select Case oneEntry.Name
                    Case "MruItems"
                        Me.serializedMruItems = CType(Utils.DeserializeProperty(oneEntry, GetType(FontListMruItemsCollection), Nothing), FontListMruItemsCollection)
                End Select
            Loop
        End Sub

        Private Sub ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
            ' Delegates to the overridable GetObjectData so the base tool data and the MRU items
            ' are both written.
            Me.GetObjectData(info, context)
        End Sub

        #End Region ' Constructor

        #Region "Properties"

		#Region "MruItems"

		<LocalizedCategory("LC_Data"), _
			Browsable(False), _
			LocalizedDescription("LD_FontListTool_P_MruItems"), _
			DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property MruItems() As FontListMruItemsCollection
			Get
				' The collection is created on first access. Its FontListTool is the root tool
				' whenever the shared props have one.
				Return Me.ExtraSharedProps.MruItems
			End Get
		End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeMruItems() As Boolean
            ' Only the root tool writes MRU items, and only when there is at least one.
            If IsRootTool AndAlso Me.MruItems IsNot Nothing AndAlso Me.MruItems.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMruItems()
            ' Clear raises an MruItems notification.
            Me.MruItems.Clear()
        End Sub

        #End Region 'MruItems

		#Region "ValueList"
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property ValueList() As ValueList
            Get
                ' With no toolbars manager there is no editor, and this returns Nothing.
                Dim fontEditor As FontNameEditor = TryCast(Me.Editor, FontNameEditor)

                If fontEditor IsNot Nothing Then
                    Return TryCast(fontEditor.ValueList, ValueList)
                End If
                Return Nothing
            End Get
            Set(ByVal value As ValueList)
                ' The list always comes from the manager's font editor, so setting it throws.
                ' ShouldSerializeValueList and an empty ResetValueList keep designers from ever
                ' calling this setter.
                Throw New Exception(SR.GetString("FontListTool_Exception_CannotSetValueList"))
            End Set
        End Property

        Protected Function ShouldSerializeValueList() As Boolean
            Return False
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetValueList()
        End Sub

        #End Region 'ValueList

		#End Region ' Properties

		#Region "Properties Friend/Overridden"

		#Region "CloneValueListItems"

        Protected Friend Overrides ReadOnly Property CloneValueListItems() As Boolean
            Get
                ' Items are not cloned; the list belongs to the manager's font editor.
                Return False
            End Get
        End Property

        #End Region ' CloneValueListItems

    #Region "DefaultDropDownStyle"

    Protected Friend Overrides ReadOnly Property DefaultDropDownStyle() As Infragistics.Win.DropDownStyle
      Get
        Return Infragistics.Win.DropDownStyle.DropDown
      End Get
    End Property

    #End Region ' DefaultDropDownStyle

		#Region "Editor"

		Protected Friend Overrides ReadOnly Property Editor() As EmbeddableEditorBase
			Get
                If Me.ToolbarsManager Is Nothing Then
                    Return Nothing
                End If

				' When merged into an MDI parent, the parent manager's font editor is used, so
				' merged tools share one font list.
				If Me.ToolbarsManager.MdiParentManager IsNot Nothing AndAlso Me.ToolbarsManager.IsMdiMerged Then
					Return Me.ToolbarsManager.MdiParentManager.FontEditor
				Else
					Return Me.ToolbarsManager.FontEditor
				End If
			End Get
		End Property

        #End Region ' Editor

        #Region "EditType"

        Protected Friend Overrides ReadOnly Property EditType() As Type
            Get
                Return GetType(String)
            End Get
        End Property

        #End Region ' EditType

		#Region "AutoCompleteDefaultValue"

        Protected Friend Overrides ReadOnly Property AutoCompleteDefaultValue() As Boolean
            Get
                Return True
            End Get
        End Property

        #End Region ' AutoCompleteDefaultValue

        #End Region ' Properties Friend/Overridden

        #Region "Methods Public"

        #Region "Reset"

        Public Overrides Sub Reset()
            ' Only the root tool clears the MRU list, matching ShouldSerializeMruItems, which
            ' writes it only for the root.
            If Me.IsRootTool Then
                Me.ResetMruItems()
            End If

            MyBase.Reset()
        End Sub

        #End Region ' Reset

		#End Region ' Methods Public
        
		#Region "Methods Overridden"

		#Region "Clone"

		Protected Friend Overrides Function Clone(ByVal cloneNewInstance As Boolean) As ToolBase
			' Built from the key alone; InitializeFrom then copies the state. MRU items are copied
			' only when cloneNewInstance is False.
			Dim newTool As FontListTool = New FontListTool(Me.Key)

			newTool.InitializeFrom(Me, cloneNewInstance)

			Return newTool
		End Function

		#End Region ' Clone

		#Region "GetObjectData"

		Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.GetObjectData(info, context)

			If Me.ShouldSerializeMruItems() Then
				Utils.SerializeProperty(info, "MruItems", Me.MruItems)
			End If
		End Sub

		#End Region ' GetObjectData

		#Region "GetToolbarUIElement"

		Protected Overrides Function GetToolbarUIElement(ByVal tool As ToolBase, ByVal parentElement As UIElement, ByVal previousElement As UIElement, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean) As UIElement
			Dim owningToolbar As UltraToolbar = Me.OwningToolbarInternal

			If owningToolbar Is Nothing Then
                Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_1"))
            End If

	        ' Create the font list tool UI element
			'
            Dim fontListToolElement As FontListToolUIElement = Nothing

            ' An element is reused only when its exact type matches and it has the same parent.
            ' Otherwise a new element is created.
            If Not previousElement Is Nothing AndAlso previousElement.GetType() Is GetType(FontListToolUIElement) Then
                fontListToolElement = TryCast(previousElement, FontListToolUIElement)
            End If

            If fontListToolElement Is Nothing OrElse fontListToolElement.Parent IsNot parentElement Then
                fontListToolElement = New FontListToolUIElement(parentElement, tool)
            Else
                fontListToolElement.InitializeElement(tool)
            End If

            Return fontListToolElement
		End Function

		#End Region ' GetToolbarUIElement

		#Region "GetToolbarUIElementType"

		Protected Friend Overrides Function GetToolbarUIElementType() As Type
			Return GetType(FontListToolUIElement)
		End Function

        #End Region 'GetToolbarUIElementType

        #Region "Initialize"

        Protected Friend Overrides Sub Initialize(ByVal parentCollection As ToolsCollectionBase)
            MyBase.Initialize(parentCollection)

            ' Apply the deserialized mru items.
            ' 
            If Me.serializedMruItems IsNot Nothing Then
                ' Set mru items on our subobject member variable directly. Otherwise
                ' the MruItems property will create another collection instead of 
                ' deserializing into this one.
                ' 
                Me.ExtraSharedProps.mruItemsField = Me.serializedMruItems

                ' Resubscribe to the prop changes since we have set the collection
                ' on our member variable directly which bypasses the code to subscribe
                ' to the subobject prop changes.
                ' 
                AddHandler Me.ExtraSharedProps.mruItemsField.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                ' Cleared so a later Initialize call does not reapply the same collection.
                Me.serializedMruItems = Nothing
            End If
        End Sub

        #End Region 'Initialize

        #Region "InitializeFrom"

        Protected Friend Overrides Sub InitializeFrom(ByVal sourceTool As ToolBase, ByVal cloneNewInstance As Boolean)
			MyBase.InitializeFrom(sourceTool, cloneNewInstance)

            Dim srcTool As FontListTool = TryCast(sourceTool, FontListTool)
            If srcTool Is Nothing Then
                Return
            End If

			If Not cloneNewInstance Then
				Dim i As Integer
				' Items are appended by text through Add(String) and are not replaced. Each add
				' raises its own notification.
				For i = 0 To srcTool.ExtraSharedProps.MruItems.Count - 1
					Me.ExtraSharedProps.MruItems.Add(srcTool.ExtraSharedProps.MruItems(i))
				Next i
			End If
		End Sub

        #End Region 'InitializeFrom

        #Region "OnSubObjectPropChanged"

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            ' Check the member variable rather than the MruItems property because the 
            ' accessor will create and assign a new MruItems.
            ' 
            If propChange.Source Is Me.ExtraSharedProps.mruItemsField Then
                ' The original change is passed along nested inside an MruItems notification.
                Me.NotifyPropChange(PropertyIds.MruItems, propChange)
                Return
            End If
            MyBase.OnSubObjectPropChanged(propChange)
        End Sub

        #End Region ' OnSubObjectPropChanged

        #End Region ' Methods Overridden

        #Region "Extra Shared Props"

        #Region "ExtraSharedPropsCount"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
            Browsable(False)> _
        Protected Overrides ReadOnly Property ExtraSharedPropsCount() As Integer
            Get
                ' Reserves one slot after the base class's slots. For example, with a base count
                ' of 2, slots 0 and 1 belong to the base and this tool uses index 2.
                Return MyBase.ExtraSharedPropsCount + 1
            End Get
        End Property

        #End Region ' ExtraSharedPropsCount

        #Region "ExtraSharedProps"

        Private ReadOnly Property ExtraSharedProps() As FontListTool.FontListToolExtraSharedProps
            Get
                ' Slot index MyBase.ExtraSharedPropsCount is this class's reserved slot; it is
                ' filled lazily.
                If Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount) Is Nothing Then
                    Dim extraProps As FontListTool.FontListToolExtraSharedProps
                    If Me.SharedProps.RootTool IsNot Nothing Then
                        ' If the root tool is not a FontListTool, TryCast yields Nothing as the
                        ' owner.
                        extraProps = New FontListToolExtraSharedProps(TryCast(Me.SharedProps.RootTool, FontListTool))
                    Else
                        extraProps = New FontListToolExtraSharedProps(Me)
                    End If
                    Me.SetExtraSharedProps(extraProps, MyBase.ExtraSharedPropsCount)
                End If

                Return CType(Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount), FontListTool.FontListToolExtraSharedProps)
            End Get
        End Property

        #End Region ' ExtraSharedProps

        #Region "FontListToolConverter Class"

        ''' <summary>
        ''' Converter for FontListTool.
        ''' </summary>
        Public Class FontListToolConverter
            Inherits ExpandableObjectConverter

            Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
                If destinationType Is GetType(InstanceDescriptor) Then
                    Return True
                End If

                Return MyBase.CanConvertTo(context, destinationType)
            End Function

            Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
                If destinationType Is GetType(InstanceDescriptor) Then
                    Dim ci As ConstructorInfo = GetType(FontListTool).GetConstructor(New Type() {GetType(String)})
                    Dim cmt As FontListTool = CType(value, FontListTool)

                    ' With isComplete False, the designer emits New FontListTool(key) and then
                    ' serializes the remaining properties separately.
                    Return New InstanceDescriptor(ci, New Object() {cmt.Key}, False)
                End If

                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End Function

        End Class

        #End Region ' FontListToolConverter Class

        #Region "ExtraSharedProps Class"

        Private Class FontListToolExtraSharedProps
            Inherits Infragistics.Shared.SubObjectBase


            Private owningTool As FontListTool = Nothing
            Friend mruItemsField As FontListMruItemsCollection = Nothing

            Friend Sub New(ByVal owningTool As FontListTool)
                Me.owningTool = owningTool
            End Sub

            Friend ReadOnly Property MruItems() As FontListMruItemsCollection
                Get
                    If Me.mruItemsField Is Nothing Then
                        Me.mruItemsField = New FontListMruItemsCollection(owningTool)
                        ' Subscribed once, when the collection is created, so MRU changes reach
                        ' OnSubObjectPropChanged on the owning tool.
                        AddHandler Me.mruItemsField.SubObjectPropChanged, owningTool.GetSubObjectPropChangeHandler()
                    End If
                    Return Me.mruItemsField
                End Get
            End Property
        End Class

        #End Region ' ExtraSharedProps Class

        #End Region ' Extra Shared Props

    End Class

#End Region 'FontListTool

#Region "FontListToolUIElement"

	''' <summary>
	''' UI element for a font list tool.
	''' </summary>
	Public Class FontListToolUIElement
        Inherits ComboBoxToolUIElement


		#Region "Constructor"

        Public Sub New(ByVal parent As UIElement, ByVal tool As ToolBase)
            MyBase.New(parent, tool)
        End Sub

        #End Region 'Constructor

    End Class

#End Region 'FontListToolUIElement

End Namespace
