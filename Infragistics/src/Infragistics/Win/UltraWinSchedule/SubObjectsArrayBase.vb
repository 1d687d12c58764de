#Region "Using directives"

Imports System.Runtime.InteropServices
Imports Infragistics.Shared
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports Infragistics.Shared.Serialization
Imports System.Drawing.Design
Imports System.Security.Permissions

#End Region

Namespace Infragistics.Win.UltraWinSchedule

    '	Class used to hold a collection of
    '	SubObjects
    '

    ''' <summary>
    ''' SubObjectsArrayBase class.
    ''' </summary>
    <Serializable(), Editor(GetType(SubObjectArrayEditorNone), GetType(UITypeEditor)), TypeConverter(GetType(UltraScheduleArrayConverter))> _
    Public MustInherit Class SubObjectsArrayBase
        Inherits Infragistics.Shared.SubObjectsCollectionBase
        Implements System.Runtime.Serialization.ISerializable, IEnumerable

#Region "SerializableSubObjectArrayBaseEnumerator class"

        ''' <summary>
        ''' This enumerator is returned only in design mode. It yields only the items for which
        ''' ShouldSerializeSubObject is True, so the designer sees just the items that need
        ''' persisting.
        ''' </summary>
        Public Class SerializableSubObjectArrayBaseEnumerator
            Implements IEnumerator

            Private subObjectArrayBase As SubObjectsArrayBase
            ''' <summary>
            ''' The value -1 means positioned before the first item. Current is not valid until
            ''' MoveNext has returned True.
            ''' </summary>
            Private index As Integer = -1

            Public Sub New(ByVal subObjectArray As SubObjectsArrayBase)
                If subObjectArray Is Nothing Then
                    Throw New ArgumentNullException()
                End If
                Me.subObjectArrayBase = subObjectArray
            End Sub ' New

            Private Function System_Collections_IEnumerator_MoveNext() As Boolean Implements IEnumerator.MoveNext
                ' The walk relies on Count staying fixed. The collection reports IsReadOnly, and
                ' its size changes only through construction or deserialization.
                Debug.Assert(Me.subObjectArrayBase.IsReadOnly, "Array bounds change during enumeration is not allowed")

                ' The scan works on a local copy and commits to index only on success. If no
                ' further item qualifies, index stays on the last item returned. For example, with
                ' 7 slots where only positions 2 and 5 qualify, MoveNext yields 2, then 5, then
                ' False with index left at 5.
                Dim i As Integer = Me.index
                While i < Me.subObjectArrayBase.Count

                    i += 1

                    If i >= Me.subObjectArrayBase.Count Then
                        Exit While
                    End If

                    ' The public GetItem adds ArrayBase itself, so i is zero-based here. That
                    ' overload creates the object when the slot is empty, so walking the
                    ' collection fills every slot it passes.
                    Dim subObject As SubObjectBase = _
                        CType(Me.subObjectArrayBase.GetItem(i), SubObjectBase)

                    If Me.subObjectArrayBase.ShouldSerializeSubObject(subObject) Then
                        Exit While
                    End If
                End While

                If i < Me.subObjectArrayBase.Count Then
                    Me.index = i
                    Return True
                End If

                Return False

            End Function ' System_Collections_IEnumerator_MoveNext

            Private ReadOnly Property System_Collections_IEnumerator_Current() As Object Implements IEnumerator.Current
                Get
                    ' This uses the same zero-based index as MoveNext, converted through the
                    ' public GetItem.
                    Return Me.subObjectArrayBase.GetItem(Me.index)
                End Get
            End Property

            Private Sub System_Collections_IEnumerator_Reset() Implements IEnumerator.Reset
                Me.index = -1
            End Sub ' System_Collections_IEnumerator_Reset

            Public ReadOnly Property Current() As SubObjectBase
                Get
                    Return TryCast(Me.subObjectArrayBase.GetItem(Me.index), SubObjectBase)
                End Get
            End Property
        End Class 'SerializableSubObjectArrayBaseEnumerator

#End Region

#Region "Serialization"
        'ICollectionBase
        Private Const _serializeTag As String = "Tag"
        Private Const serializeCount As String = "Count"
        Private Const serializeArrayBase As String = "ArrayBase"
        Private Const serializeItem As String = "ArrayItem"

#End Region 'Serialization

#Region "Member Data"
        ''' <summary>
        ''' This is the external number of the first slot: 1 for days of the month and 0 for days of
        ''' the week. An external index equals the List index plus ArrayBase.
        ''' </summary>
        Private arrayBaseValue As Integer = 1      'start of array
        Private initialCapacityValue As Integer = 1     'size of Array

#End Region 'Member Data

#Region "Constructor"

        '
        ' Constructor
        '
        Friend Sub New(ByVal dimensions As Integer)
            ' Every slot is pre-filled with Nothing, so Count equals the dimension from the start.
            ' Items are created only when they are first read with create set to True.
            Me.initialCapacityValue = dimensions
            Dim ctr As Integer
            For ctr = 0 To Me.initialCapacityValue - 1
                List.Add(Nothing)
            Next ctr
        End Sub

#End Region 'Constructor

#Region "GetItem"
        ' Returns the item at the given index
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Function GetItem(ByVal index As Integer) As Object
            ' This converts a zero-based position into external numbering. With ArrayBase 1,
            ' GetItem(0) reads day 1.
            Return GetItem(index + Me.ArrayBase, True)
        End Function 'GetItem

#End Region ' GetItem

#Region "All"

        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return True
            End Get
        End Property

        '
        ' Returns the initial size
        '
        Protected Overrides ReadOnly Property InitialCapacity() As Integer
            Get
                Return Me.initialCapacityValue       'base on dimensions in constructor
            End Get
        End Property

        ''' <summary>
        ''' Gets/sets all of the <see cref="SubObjectBase"/> objects in the collection.
        ''' </summary>
        ''' <remarks>
        ''' This property is set when deserializing a collection to set all of the objects in a collection. 
        ''' When getting the property, you will get an array of <see cref="SubObjectBase"/> objects containing all of the items
        ''' in the collection.
        ''' </remarks>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property All() As Object()
            Get
                ' Count includes empty slots, so the returned array always has one element per
                ' slot.
                If Count > 0 Then
                    ' Be sure to return all the items in the collection, null or non-null.
                    ' The Count property returns the total even if an item is null.
                    '
                    Dim objects(Count - 1) As Object
                    Dim i As Integer
                    For i = 0 To Count - 1
                        ' Create is True here, so empty slots are filled before they are returned.
                        objects(i) = GetItem(i + Me.ArrayBase, True)
                    Next

                    Return objects
                End If
                Return New Object() {}
            End Get
            Set(ByVal value As Object())
                ' The collection has a fixed size and its items are created internally, so they
                ' cannot be replaced as a whole.
                Throw New NotSupportedException()
            End Set
        End Property

        '
        ' Returns the item at the given index
        '
        Protected Overloads Function GetItem(ByVal index As Integer, ByVal create As Boolean) As SubObjectBase

            ' This converts external numbering to a List position. With ArrayBase 1, day 31 maps
            ' to position 30.
            Dim list_index As Integer = index - Me.arrayBaseValue

            ' The valid range runs from ArrayBase to Count - 1 + ArrayBase. That is 1 to 31 for
            ' days of the month and 0 to 6 for days of the week.
            If list_index < 0 OrElse list_index >= List.Count Then

                Throw New ArgumentOutOfRangeException(SR.GetString("LER_Exception_363"), SR.GetString("LER_Exception_373", arrayBaseValue, List.Count - 1 + arrayBaseValue))

            End If
            Dim item As SubObjectBase = CType(List(list_index), SubObjectBase)

            If item Is Nothing Then
                Debug.Assert(False, _
                    "An EditOptionBase object in this array is null, it should not be")

                '	If the object is null, this could be that it is being accessed
                '	by the designer for persistence. If we are allowed to create
                '	the object if it is null, do so, if not, return null.
                '
                If create Then
                    ' CreateSubObject receives the external index, not the List position, so it
                    ' gets the day number or weekday value. The handler is hooked here because
                    ' lazily created items never pass through Add.
                    item = CreateSubObject(index)
                    List(list_index) = item

                    ' Hooked in the PropChangeHandler here instead of doing it in the SubObjectsCollectionBase.Add.
                    '
                    AddHandler item.SubObjectPropChanged, SubObjectPropChangeHandler
                End If
            End If

            Return item
        End Function 'GetItem

#End Region ' GetItem

#Region "Reset"

        ''' <summary>
        ''' Resets all properties to their default value.
        ''' </summary>
        ''' <remarks>
        ''' When this object is reset, all its properties and all its subobjects properties are reset to their defaults.
        ''' Also, the collection itself is cleared.
        ''' </remarks>
        Protected Sub ResetItems()
            Dim ctr As Integer
            For ctr = 0 To Me.Count - 1

                ' Create is False, so slots never filled are skipped rather than created just to
                ' be reset. ArrayChanged is raised once for each item reset, not once for the
                ' whole pass.
                Dim subObject As SubObjectBase = Me.GetItem(ctr + Me.arrayBaseValue, False)

                If Not subObject Is Nothing Then
                    Me.ResetSubItem(subObject)
                    Me.ArrayChanged()
                End If
            Next ctr

        End Sub 'ResetItems

#End Region  'Reset

#Region "Properties: ArrayBase and Base of collection"
        Protected Property ArrayBase() As Integer
            Get
                Return Me.arrayBaseValue
            End Get
            Set(ByVal Value As Integer)
                Me.arrayBaseValue = Value
            End Set
        End Property

        Public ReadOnly Property CollectionBase() As Integer
            Get
                Return Me.arrayBaseValue
            End Get
        End Property


#End Region 'Properties: ArrayBase and Base of collection

#Region "Internal Methods to serialize ColorInfo and reset it if needed"

        Friend Function ShouldSerializeItem(ByVal subObject As SubObjectBase) As Boolean
            Return Me.ShouldSerializeSubObject(subObject)
        End Function 'ShouldSerializeItem

        Friend Sub ResetItem(ByVal subObject As SubObjectBase)
            Me.ResetSubItem(subObject)
        End Sub

        Friend Function Exists(ByVal index As Integer) As Boolean
            ' The index is in external numbering and is converted the same way as in GetItem.
            Return Not List(index - Me.arrayBaseValue) Is Nothing
        End Function

        Protected Overridable Function ShouldSerializeSubObject(ByVal subObject As SubObjectBase) As Boolean
            ' By default every item is persisted. Subclasses narrow this to items that differ from
            ' their defaults.
            Return True
        End Function 'ShouldSerializeSubObject

#End Region ' Internal Methods to serialize ColorInfo and reset it if needed

#Region "Reset"

        ''' <summary>
        ''' Resets all properties to their default value.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">When this object is reset, all its properties and all its subobjects properties are reset to their defaults.
        ''' Also, the collection itself is cleared.</p>
        ''' </remarks>
        Public Sub Reset()
            Me.ResetTag()
            Me.ResetItems()
        End Sub


#End Region ' Reset

#Region "Serialization Info"

        ''' <summary>
        ''' Serializes additional object data.
        ''' </summary>
        ''' <param name="info">The instance of the SerializationInfo class to use.</param>
        ''' <param name="context">The instance of the StreamingContext structure to use.</param>
        Protected Overridable Sub SerializeObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' Does nothing in the base class implementation.
            '
        End Sub 'SerializeObjectData

        '
        '	This property is overridden by member
        '	controls. All objects should override this to return
        '	TRUE if the values need to be serialized
        '
        ''' <summary>
        ''' Gets a value indicating if the object is tracking properties that need to be serialized.
        ''' </summary>
        Protected Overridable ReadOnly Property ShouldSerializeDerived() As Boolean
            Get
                Return False
            End Get
        End Property 'ShouldSerializeDerived

#End Region ' Serialization Info

#Region "Serialization Constructor"

        '
        '	Protected constructor. Needed for deserialization. 
        '
        ' A separate protected constructor is needed for deserialization because there
        ' is a parameterized constructor which takes in dimensions.
        '
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)


            '	Get the serialized data as SerializationInfo
            '
            Dim entry As System.Runtime.Serialization.SerializationEntry

            '	Loop through the entries and populate accordingly
            '
            For Each entry In info

                ' Items are stored under "ArrayItem" followed by their zero-based List position,
                ' so "ArrayItem4" goes back into List(4). GetObjectData writes Count before any
                ' item, so the slots already exist when items are assigned here.
                If (TypeOf entry.Value Is SubObjectBase) AndAlso entry.Name.IndexOf(serializeItem) <> -1 Then
                    Dim name As String = entry.Name
                    ' The suffix after the prefix must be a plain integer. Any other suffix makes
                    ' Integer.Parse throw.
                    Dim key As Integer = Integer.Parse(name.Substring(serializeItem.Length))
                    Dim item As SubObjectBase = CType(Utils.DeserializeProperty(entry, GetType(SubObjectBase), Nothing), SubObjectBase)

                    List(key) = item
                Else

                    Select Case entry.Name

                        Case _serializeTag
                            ' Load the localized text
                            '
                            Me.DeserializeTag(entry)

                        Case serializeCount
                            ' Count restores the capacity and pre-fills the slots with Nothing, in
                            ' the same way as the normal constructor.
                            Me.initialCapacityValue = CInt(Utils.DeserializeProperty(entry, GetType(System.Int32), Me.initialCapacityValue))
                            Dim ctr As Integer
                            For ctr = 0 To Me.initialCapacityValue - 1
                                List.Add(Nothing)
                            Next ctr
                        Case serializeArrayBase
                            ' Item keys are List positions, so restoring ArrayBase does not move
                            ' any item. When the entry is absent, the field keeps its initial
                            ' value of 1.
                            Me.arrayBaseValue = CInt(Utils.DeserializeProperty(entry, GetType(System.Int32), Me.arrayBaseValue))
                    End Select
                End If
            Next
        End Sub 'ctor Special serialization

#End Region ' Serialization Constructor 

#Region "Serialization Methods"

#Region "GetObjectData"

        '
        '	Serialization method used to serialize the control's state. We
        '	save the state of any member objects here. The entire object is
        '	also marked serializable which will cause binary serialization
        '	but this Collection class is used in conjunction with Infragistics'
        '	designer assemblies to persist property settings into code.
        '
        ''' <summary>
        ''' Serialization method used to serialize the collection's state.
        ''' </summary>
        ''' <param name="info">The instance of the SerializationInfo class to use.</param>
        ''' <param name="context">The instance of the StreamingContext structure to use.</param>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            'Collection must be serialized totally.  Return all items.
            Utils.SerializeProperty(info, serializeCount, Me.Count)
            Utils.SerializeProperty(info, serializeArrayBase, Me.arrayBaseValue)


            '	Serialize the "items" if applicable
            Dim i As Integer

            ' Keys use the zero-based position i, not the external number. Day of month 5 at
            ' ArrayBase 1 is written as "ArrayItem4".
            For i = 0 To Me.Count - 1
                '
                '	Serialize items that need to be serialized
                Dim subObject As SubObjectBase = Me.GetItem(i + Me.arrayBaseValue, False)

                ' Create is False, so slots never filled are not written. They come back as
                ' Nothing and are created again on first access.
                If Not subObject Is Nothing Then
                    If Me.ShouldSerializeSubObject(subObject) Then
                        Utils.SerializeProperty(info, serializeItem & i.ToString(), subObject)
                    End If
                End If
            Next i

            Me.SerializeTag(info)

            ' Collection-level data beyond the items is written only when a subclass reports that
            ' it has some.
            If Me.ShouldSerializeDerived Then
                Me.SerializeObjectData(info, context)
            End If
        End Sub ' GetObjectData

#End Region ' GetObjectData

#Region "ShouldSerialize"

        ''' <summary>
        ''' Returns true if the collection should be serialized. You do not need to use this member unless you are currently writing a custom Type Editor or Type Converter for the collection.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerialize() As Boolean
            ' Loop through the collection
            '  and check the items to see if they
            '  should be serialized. If not, don't serialize the collection.
            Dim i As Integer
            ' The loop returns True at the first item that needs saving. Only if none does is the
            ' answer left to ShouldSerializeDerived.
            For i = 0 To Me.Count - 1
                '
                '	If an item in the collection needs to be serialized
                '	return TRUE immediately and serialize the collection.
                Dim subObject As SubObjectBase = Me.GetItem(i + Me.ArrayBase, False)

                If Not subObject Is Nothing Then
                    If Me.ShouldSerializeSubObject(subObject) Then Return True
                End If
            Next
            '
            '	If no items in the collection need to be serialized
            '	in the loop above, return false. Also call the derived
            '	ShouldSerialize property to see if properties of the
            '	collection object itself should be serialized.
            '
            Return Me.ShouldSerializeDerived

        End Function

#End Region ' ShouldSerialize

#End Region ' Serialization Methods

#Region "Add"

        ''' <summary>
        ''' used by Infragistics.ActiveX.Win.ShapesChildCollectionEditor to add items to the collection.
        ''' </summary>
        ''' <param name="subObject"></param>

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub Add(ByVal subObject As SubObjectBase)
            If subObject Is Nothing Then
                Throw New ArgumentNullException()
            End If

            ' The subclass reports the external position, and subtracting ArrayBase gives the
            ' slot. A DayOfMonth for day 31 lands in position 30.
            Dim index As Integer = Me.GetSubObjectPosition(subObject) - Me.arrayBaseValue

            ' The object replaces whatever is in its slot, so Count never changes. A position
            ' outside the slots throws instead.
            If index < 0 OrElse index > Me.List.Count - 1 Then
                Dim typeName As String = subObject.[GetType]().Name
                Dim message As String = String.Format("Invalid index: {0}[{1}].", typeName, index)
                Throw New ArgumentOutOfRangeException(message)
            End If

            Me.List(index) = subObject
            ' The item is initialized only after it is placed, so its owner is set to the
            ' collection's owner when one exists.
            Me.InitSubObject(subObject)
        End Sub

#End Region 'Add

#Region "IEnumerable Interface"

        Private Function System_Collections_IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' At design time the enumerator filters out items at their defaults. At run time every
            ' slot is enumerated.
            If Me.IsDesignMode() Then
                Return New SerializableSubObjectArrayBaseEnumerator(Me)
            Else
                Return New DisposableObjectEnumeratorBase(Me)
            End If
        End Function 'GetEnumerator

#End Region

#Region "ISerializable Interface"

        Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
            ' The interface method forwards to the overridable public method so that subclasses
            ' can extend what is saved.
            Me.GetObjectData(info, context)
        End Sub

#End Region 'ISerializable Interface

#Region "Methods"

#Region "Abstract Methods"

        ''' <summary>
        ''' Creates a new <see cref="SubObjectBase"/> obejct.
        ''' </summary>
        ''' <param name="index">The index of the item to create.</param>
        ''' <returns>A new <see cref="SubObjectBase"/> obejct.</returns>
        Protected MustOverride Function CreateSubObject(ByVal index As Integer) As SubObjectBase

        ''' <summary>
        ''' The result must be in external numbering, because Add subtracts ArrayBase from it.
        ''' </summary>
        Protected MustOverride Function GetSubObjectPosition(ByVal subObject As SubObjectBase) As Integer

        ''' <summary>
        ''' Notifies when the array has been changed.
        ''' </summary>
        Protected MustOverride Sub ArrayChanged()

        ''' <summary>
        ''' Overridden. Resets all properties to their default values.
        ''' </summary>
        ''' <param name="subObject">The object to be reset.</param>
        Protected MustOverride Sub ResetSubItem(ByVal subObject As SubObjectBase)

        Protected MustOverride Function IsDesignMode() As Boolean

        Protected MustOverride Sub InitSubObject(ByVal subObject As SubObjectBase)

#End Region 'Abstract Methods

#Region "ResetExistingItems"

        '
        ' Added a function to reset all the existing items.
        '
        Friend Sub ResetExistingItems()
            Me.ResetItems()
        End Sub

#End Region ' ResetExistingItems

#End Region 'Methods

    End Class 'SubObjectsArrayBase
End Namespace
