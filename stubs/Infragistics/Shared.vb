' Stand-in for the control vendor's shared library (namespace Infragistics.Shared), which is not in the code base:
' the object model bases, change notification, keyed collections, licence types and designer helpers that
' Infragistics calls. Written from the callers in Infragistics; only the members they use.
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace Infragistics.Shared

    ''' <summary>One change notification: who changed, which property, and the change that caused it.</summary>
    Partial Public Class PropChangeInfo
        Private ReadOnly _source As Object
        Private ReadOnly _propId As Object
        Private ReadOnly _trigger As PropChangeInfo

        Public Sub New(ByVal source As Object, ByVal propId As Object, ByVal trigger As PropChangeInfo)
            Me._source = source
            Me._propId = propId
            Me._trigger = trigger
        End Sub

        Public ReadOnly Property Source() As Object
            Get
                Return Me._source
            End Get
        End Property

        Public ReadOnly Property PropId() As Object
            Get
                Return Me._propId
            End Get
        End Property

        Public ReadOnly Property Trigger() As PropChangeInfo
            Get
                Return Me._trigger
            End Get
        End Property

        ''' <summary>Walks the trigger chain for the first change with the given property id.</summary>
        Public Function FindPropId(ByVal propId As Object) As PropChangeInfo
            Dim pci As PropChangeInfo = Me
            While pci IsNot Nothing
                If Object.Equals(pci.PropId, propId) Then Return pci
                pci = pci.Trigger
            End While
            Return Nothing
        End Function

        ''' <summary>Walks the trigger chain for the first change raised by the given source.</summary>
        Public Function FindSource(ByVal source As Object) As PropChangeInfo
            Dim pci As PropChangeInfo = Me
            While pci IsNot Nothing
                If pci.Source Is source Then Return pci
                pci = pci.Trigger
            End While
            Return Nothing
        End Function
    End Class

    Public Delegate Sub SubObjectPropChangeEventHandler(ByVal propChange As PropChangeInfo)

    ''' <summary>An object that can be disposed once and tells listeners.</summary>
    Public MustInherit Class DisposableObject
        Implements IDisposable

        Private _disposed As Boolean

        ''' <summary>A deep copy of a serializable object, made by serializing it and reading it back through binder.</summary>
        Public Shared Function CloneSerializableObject(ByVal source As Object, ByVal binder As SerializationBinder) As Object
            If source Is Nothing Then Return Nothing
            Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, New StreamingContext(StreamingContextStates.Clone))
            Using stream As New System.IO.MemoryStream()
                formatter.Serialize(stream, source)
                stream.Position = 0
                formatter.Binder = binder
                Return formatter.Deserialize(stream)
            End Using
        End Function

        ''' <summary>Whether a type is signed with the same public key as this library (so it may be trusted).</summary>
        Public Shared Function HasSamePublicKey(ByVal type As Type) As Boolean
            Dim a As Byte() = type.Assembly.GetName().GetPublicKey()
            Dim b As Byte() = GetType(DisposableObject).Assembly.GetName().GetPublicKey()
            If a Is Nothing OrElse b Is Nothing OrElse a.Length <> b.Length Then Return False
            For i As Integer = 0 To a.Length - 1
                If a(i) <> b(i) Then Return False
            Next
            Return True
        End Function

        Public ReadOnly Property Disposed() As Boolean
            Get
                Return Me._disposed
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            If Me._disposed Then Return
            Me._disposed = True
            Me.OnDispose()
        End Sub

        Protected Overridable Sub OnDispose()
        End Sub
    End Class

    ''' <summary>Base of the object model's sub-objects: property change notification to listeners and a Tag.</summary>
    <Serializable()> _
    Partial Public MustInherit Class SubObjectBase
        Inherits DisposableObject

        Protected tagValue As Object
        Protected Const TagSerializationName As String = "Tag"
        Private _listeners As SubObjectPropChangeEventHandler
        Private _handler As SubObjectPropChangeEventHandler

        Public Custom Event SubObjectPropChanged As SubObjectPropChangeEventHandler
            AddHandler(ByVal value As SubObjectPropChangeEventHandler)
                Me._listeners = CType([Delegate].Combine(Me._listeners, value), SubObjectPropChangeEventHandler)
            End AddHandler
            RemoveHandler(ByVal value As SubObjectPropChangeEventHandler)
                Me._listeners = CType([Delegate].Remove(Me._listeners, value), SubObjectPropChangeEventHandler)
            End RemoveHandler
            RaiseEvent(ByVal propChange As PropChangeInfo)
                If Me._listeners IsNot Nothing Then Me._listeners(propChange)
            End RaiseEvent
        End Event

        Public ReadOnly Property HasListeners() As Boolean
            Get
                Return Me._listeners IsNot Nothing
            End Get
        End Property

        <DefaultValue(CType(Nothing, Object)), Browsable(False)> _
        Public Property Tag() As Object
            Get
                Return Me.tagValue
            End Get
            Set(ByVal value As Object)
                If Not Object.Equals(Me.tagValue, value) Then
                    Me.tagValue = value
                    Me.NotifyPropChange("Tag")
                End If
            End Set
        End Property

        Protected Sub NotifyPropChange(ByVal propId As Object)
            Me.NotifyPropChange(propId, Nothing)
        End Sub

        Protected Overridable Sub NotifyPropChange(ByVal propId As Object, ByVal trigger As PropChangeInfo)
            Dim pci As New PropChangeInfo(Me, propId, trigger)
            Me.OnObjectPropChanged(pci)
            If Me._listeners IsNot Nothing Then
                Me._listeners(pci)
            End If
        End Sub

        ''' <summary>Called for each change of this object before its listeners hear of it.</summary>
        Protected Overridable Sub OnObjectPropChanged(ByVal propChange As PropChangeInfo)
        End Sub

        ''' <summary>Handler to hook on the SubObjectPropChanged event of owned sub-objects.</summary>
        Protected ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
            Get
                If Me._handler Is Nothing Then
                    Me._handler = New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
                End If
                Return Me._handler
            End Get
        End Property

        Protected Overridable Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
        End Sub

        Public Overridable Function ShouldSerializeTag() As Boolean
            Return Me.tagValue IsNot Nothing AndAlso (TypeOf Me.tagValue Is String OrElse Me.tagValue.GetType().IsSerializable)
        End Function

        Public Sub ResetTag()
            Me.Tag = Nothing
        End Sub

        Protected Sub SerializeTag(ByVal info As SerializationInfo)
            If Me.ShouldSerializeTag() Then info.AddValue("Tag", Me.tagValue)
        End Sub

        Protected Sub DeserializeTag(ByVal entry As SerializationEntry)
            Me.tagValue = entry.Value
        End Sub

        Protected Overrides Sub OnDispose()
            Me._listeners = Nothing
            Me.RaiseSubObjectDisposed()
        End Sub
    End Class

    ''' <summary>A sub-object with a string key, kept unique within its collection.</summary>
    <Serializable()> _
    Partial Public MustInherit Class KeyedSubObjectBase
        Inherits SubObjectBase

        Private _key As String
        Friend _collection As KeyedSubObjectsCollectionBase

        Public Property Collection() As KeyedSubObjectsCollectionBase
            Get
                Return Me._collection
            End Get
            Set(ByVal value As KeyedSubObjectsCollectionBase)
                Me._collection = value
            End Set
        End Property

        Protected Sub New()
        End Sub

        Protected Sub New(ByVal key As String)
            Me._key = key
        End Sub

        <DefaultValue("")> _
        Public Overridable Property Key() As String
            Get
                If Me._key Is Nothing Then Return String.Empty
                Return Me._key
            End Get
            Set(ByVal value As String)
                If value IsNot Nothing AndAlso value.Length > 0 AndAlso Me._collection IsNot Nothing Then
                    Dim other As KeyedSubObjectBase = Me._collection.GetItemByKey(value)
                    If other IsNot Nothing AndAlso other IsNot Me Then
                        Throw New ArgumentException("Key already exists in the collection: " & value)
                    End If
                End If
                Me._key = value
                Me.NotifyPropChange(SubObjectBase.NotifyId.Key)
            End Set
        End Property

        Public Overridable Function ShouldSerializeKey() As Boolean
            Return Me._key IsNot Nothing AndAlso Me._key.Length > 0
        End Function

        Public Property PrimaryCollection() As KeyedSubObjectsCollectionBase
            Get
                Return Me._collection
            End Get
            Set(ByVal value As KeyedSubObjectsCollectionBase)
                Me._collection = value
            End Set
        End Property

        Public ReadOnly Property Index() As Integer
            Get
                If Me._collection Is Nothing Then Return -1
                Return Me._collection.IndexOf(Me)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Me.Key
        End Function
    End Class

    ''' <summary>A list of disposable objects with protected add/insert/remove.</summary>
    Public MustInherit Class DisposableObjectCollectionBase
        Inherits SubObjectBase
        Implements IList

        Private _list As ArrayList

        Protected Overridable ReadOnly Property InitialCapacity() As Integer
            Get
                Return 10
            End Get
        End Property

        Protected Overridable ReadOnly Property List() As ArrayList
            Get
                If Me._list Is Nothing Then Me._list = New ArrayList(Math.Max(0, Me.InitialCapacity))
                Return Me._list
            End Get
        End Property

        Public Overridable ReadOnly Property Count() As Integer Implements ICollection.Count
            Get
                If Me._list Is Nothing Then Return 0
                Return Me._list.Count
            End Get
        End Property

        Public Overridable ReadOnly Property IsReadOnly() As Boolean Implements IList.IsReadOnly
            Get
                Return False
            End Get
        End Property

        Public Overridable Property All() As Object()
            Get
                If Me._list Is Nothing Then Return New Object() {}
                Return Me._list.ToArray()
            End Get
            Set(ByVal value As Object())
                Me.InternalClear()
                If value IsNot Nothing Then
                    For Each o As Object In value
                        Me.InternalAdd(o)
                    Next
                End If
            End Set
        End Property

        Public Overridable Function GetItem(ByVal index As Integer) As Object
            Return Me.List(index)
        End Function

        Protected Overridable Function CreateArray() As Object()
            Return New Object(Me.Count - 1) {}
        End Function

        Protected Overridable Function InternalAdd(ByVal item As Object) As Integer
            Dim so As SubObjectBase = TryCast(item, SubObjectBase)
            If so IsNot Nothing Then AddHandler so.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Return Me.List.Add(item)
        End Function

        Protected Overridable Sub InternalInsert(ByVal index As Integer, ByVal item As Object)
            Dim so As SubObjectBase = TryCast(item, SubObjectBase)
            If so IsNot Nothing Then AddHandler so.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.List.Insert(index, item)
        End Sub

        Protected Overridable Sub InternalRemove(ByVal item As Object)
            Dim so As SubObjectBase = TryCast(item, SubObjectBase)
            If so IsNot Nothing Then RemoveHandler so.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.List.Remove(item)
        End Sub

        Protected Overridable Sub InternalRemove(ByVal index As Integer)
            Me.InternalRemove(Me.List(index))
        End Sub

        Protected Overridable Sub InternalClear()
            If Me._list Is Nothing Then Return
            For Each o As Object In Me._list.ToArray()
                Dim so As SubObjectBase = TryCast(o, SubObjectBase)
                If so IsNot Nothing Then RemoveHandler so.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Next
            Me._list.Clear()
        End Sub

        Public Function Contains(ByVal value As Object) As Boolean Implements IList.Contains
            Return Me._list IsNot Nothing AndAlso Me._list.Contains(value)
        End Function

        Public Overridable Function IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
            If Me._list Is Nothing Then Return -1
            Return Me._list.IndexOf(value)
        End Function

        Public Overridable Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.List.GetEnumerator()
        End Function

        Public Overridable Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
            Me.List.CopyTo(array, index)
        End Sub

        Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
            Get
                Return Me.List.SyncRoot
            End Get
        End Property

        Private ReadOnly Property IList_IsFixedSize() As Boolean Implements IList.IsFixedSize
            Get
                Return False
            End Get
        End Property

        Private Property IList_Item(ByVal index As Integer) As Object Implements IList.Item
            Get
                Return Me.GetItem(index)
            End Get
            Set(ByVal value As Object)
                Throw New NotSupportedException()
            End Set
        End Property

        Private Function IList_Add(ByVal value As Object) As Integer Implements IList.Add
            Throw New NotSupportedException()
        End Function

        Private Sub IList_Clear() Implements IList.Clear
            Throw New NotSupportedException()
        End Sub

        Private Sub IList_Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
            Throw New NotSupportedException()
        End Sub

        Private Sub IList_Remove(ByVal value As Object) Implements IList.Remove
            Throw New NotSupportedException()
        End Sub

        Private Sub IList_RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
            Throw New NotSupportedException()
        End Sub

        Protected Overrides Sub OnDispose()
            Me.InternalClear()
            MyBase.OnDispose()
        End Sub
    End Class

    Public MustInherit Class SubObjectsCollectionBase
        Inherits DisposableObjectCollectionBase
    End Class

    ''' <summary>A collection of keyed sub-objects, reachable by index or by key (keys are case-insensitive).</summary>
    Partial Public MustInherit Class KeyedSubObjectsCollectionBase
        Inherits SubObjectsCollectionBase

        Protected Overridable Overloads Function GetItem(ByVal key As String) As IKeyedSubObject
            Dim item As KeyedSubObjectBase = Me.GetItemByKey(key)
            If item Is Nothing Then Throw New ArgumentException("Key not found: " & key)
            Return item
        End Function

        Protected Sub ValidateKeyDoesNotExist(ByVal key As String)
            If key IsNot Nothing AndAlso key.Length > 0 AndAlso Me.GetItemByKey(key) IsNot Nothing Then
                Throw New ArgumentException("Key already exists in the collection: " & key)
            End If
        End Sub

        ''' <summary>A number not used as InternalID by any item yet.</summary>
        Public Function GetUniqueID() As Integer
            Dim max As Integer = 0
            For Each o As Object In Me.List
                Dim p As System.Reflection.PropertyInfo = o.GetType().GetProperty("InternalID")
                If p IsNot Nothing Then max = Math.Max(max, CInt(p.GetValue(o, Nothing)))
            Next
            Return max + 1
        End Function

        Friend Function GetItemByKey(ByVal key As String) As KeyedSubObjectBase
            If key Is Nothing Then Return Nothing
            For i As Integer = 0 To Me.Count - 1
                Dim item As KeyedSubObjectBase = TryCast(Me.List(i), KeyedSubObjectBase)
                If item IsNot Nothing AndAlso String.Compare(item.Key, key, StringComparison.OrdinalIgnoreCase) = 0 Then Return item
            Next
            Return Nothing
        End Function

        Public Function Exists(ByVal key As String) As Boolean
            Return Me.GetItemByKey(key) IsNot Nothing
        End Function

        Protected Overrides Function InternalAdd(ByVal item As Object) As Integer
            Me.ClaimItem(item)
            Return MyBase.InternalAdd(item)
        End Function

        Protected Overrides Sub InternalInsert(ByVal index As Integer, ByVal item As Object)
            Me.ClaimItem(item)
            MyBase.InternalInsert(index, item)
        End Sub

        Protected Overrides Sub InternalRemove(ByVal item As Object)
            Dim keyed As KeyedSubObjectBase = TryCast(item, KeyedSubObjectBase)
            If keyed IsNot Nothing AndAlso keyed._collection Is Me Then keyed._collection = Nothing
            MyBase.InternalRemove(item)
        End Sub

        Private Sub ClaimItem(ByVal item As Object)
            Dim keyed As KeyedSubObjectBase = TryCast(item, KeyedSubObjectBase)
            If keyed Is Nothing Then Return
            If keyed.ShouldSerializeKey() AndAlso Me.GetItemByKey(keyed.Key) IsNot Nothing Then
                Throw New ArgumentException("Key already exists in the collection: " & keyed.Key)
            End If
            If Me.IsPrimaryCollection Then keyed._collection = Me
        End Sub

        ''' <summary>False for a collection that lists items owned by another (it does not become their PrimaryCollection).</summary>
        Protected Overridable ReadOnly Property IsPrimaryCollection() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    ''' <summary>Enumerates a disposable object collection.</summary>
    Public Class DisposableObjectEnumeratorBase
        Implements IEnumerator

        Private ReadOnly _items As Object()
        Private _index As Integer = -1

        Public Sub New(ByVal collection As DisposableObjectCollectionBase)
            Me._items = collection.All
        End Sub

        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                Return Me._items(Me._index)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Me._index += 1
            Return Me._index < Me._items.Length
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            Me._index = -1
        End Sub
    End Class

    ''' <summary>Keyed event handler store (System.ComponentModel.EventHandlerList under another name).</summary>
    Public Class EventHandlerDictionary
        Private ReadOnly _handlers As New Dictionary(Of Object, [Delegate])()

        Public Sub New()
        End Sub

        Public Sub New(ByVal capacity As Integer)
        End Sub

        Public Sub [AddHandler](ByVal key As Object, ByVal value As [Delegate])
            Dim existing As [Delegate] = Nothing
            Me._handlers.TryGetValue(key, existing)
            Me._handlers(key) = [Delegate].Combine(existing, value)
        End Sub

        Public Sub [RemoveHandler](ByVal key As Object, ByVal value As [Delegate])
            Dim existing As [Delegate] = Nothing
            If Me._handlers.TryGetValue(key, existing) Then
                Me._handlers(key) = [Delegate].Remove(existing, value)
            End If
        End Sub

        Default Public ReadOnly Property Item(ByVal key As Object) As [Delegate]
            Get
                Dim existing As [Delegate] = Nothing
                Me._handlers.TryGetValue(key, existing)
                Return existing
            End Get
        End Property
    End Class

    ''' <summary>The licence object a licensed component holds (what LicenseManager.Validate returned).</summary>
    Public MustInherit Class UltraLicense
        Inherits License
    End Class

    Public Interface IUltraLicensedComponent
        ReadOnly Property License() As UltraLicense
    End Interface

    ''' <summary>Per-name overrides of resource strings.</summary>
    Public Class ResourceCustomizer
        Private ReadOnly _strings As New Dictionary(Of String, String)()

        Public Sub SetCustomizedString(ByVal name As String, ByVal value As String)
            If value Is Nothing Then
                Me._strings.Remove(name)
            Else
                Me._strings(name) = value
            End If
        End Sub

        Public Function GetCustomizedString(ByVal name As String) As String
            Dim value As String = Nothing
            Me._strings.TryGetValue(name, value)
            Return value
        End Function

        Public Sub ResetCustomizedString(ByVal name As String)
            Me._strings.Remove(name)
        End Sub

        Public Sub ResetAllCustomizedStrings()
            Me._strings.Clear()
        End Sub
    End Class

    ''' <summary>Designer-only: the About box editor (no dialog here; the value is returned unchanged).</summary>
    Public Class AboutDialogEditor
        Inherits System.Drawing.Design.UITypeEditor
    End Class

    Public Class PrimitiveTypeConverter
        Inherits TypeConverter
    End Class

    Public Class PrimitiveTypeUITypeEditor
        Inherits System.Drawing.Design.UITypeEditor
    End Class

    ''' <summary>Component designer base of the suite's components.</summary>
    Public Class UltraComponentDesigner
        Inherits System.ComponentModel.Design.ComponentDesigner
    End Class

    ''' <summary>Designer-only dialogs named by the designers (not shown here).</summary>
    Public Class AboutDialog
        Inherits Form

        Public Sub New(ByVal component As Object)
            Me.Text = If(component Is Nothing, String.Empty, component.GetType().Name)
        End Sub
    End Class

    Public Class UltraPropertyPageDialog
        Inherits Form

        Public Sub New(ByVal component As Object)
            Dim grid As New PropertyGrid()
            grid.Dock = DockStyle.Fill
            grid.SelectedObject = component
            Me.Controls.Add(grid)
        End Sub
    End Class

End Namespace

Namespace Infragistics.Shared.Serialization

    ''' <summary>Serialization binder: maps a stored type name to a type of this assembly by its name.</summary>
    Public Class Binder
        Inherits SerializationBinder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim t As Type = GetType(Binder).Assembly.GetType(typeName, False)
            If t IsNot Nothing Then Return t
            Return Type.GetType(typeName & ", " & assemblyName, False)
        End Function
    End Class

End Namespace
