' Holds an ordered, keyed list of Appearance objects for one image-list provider and keeps each
' member wired to the collection. Every addition path (the Add overloads, Insert, the IList
' members, the item setter, Clone and deserialization) runs through AddAppearanceHelper or
' InsertAppearanceHelper. These subscribe the collection to the item's SubObjectPropChanged event
' and set its Collection back-reference, and Remove and Clear undo both. Property changes of any
' member are re-raised as an AppearancesCollection change. Binary serialization writes a Count
' entry plus one entry per item, and the protected constructor rebuilds the list from those
' entries.
#Region "Using directives"
Imports System.ComponentModel
Imports System.ComponentModel.Design

Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports System.Drawing.Imaging
Imports System.Drawing.Design

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

Imports Infragistics.Win.UltraImageEditor
#End Region

Namespace Infragistics.Win

#Region "Appearances"

    ''' <summary>
    ''' AppearancesCollection.
    ''' </summary>
    <Serializable(), ListBindable(False)> _
    Public Class AppearancesCollection
        Inherits Infragistics.Shared.KeyedSubObjectsCollectionBase
        Implements ISerializable, ICloneable, System.Collections.IList

        ''' <summary>
        ''' Stores the provider only; the capacity stays at the field default of 10.
        ''' </summary>
        Public Sub New(ByVal imagelistProvider As Infragistics.Win.IImageListProvider)
            Me.imagelistProviderValue = imagelistProvider
        End Sub

        ''' <summary>
        ''' initialCapacity is returned as is by the InitialCapacity override, with no range check,
        ''' so zero or negative values pass through unchanged.
        ''' </summary>
        Public Sub New(ByVal imagelistProvider As Infragistics.Win.IImageListProvider, ByVal initialCapacity As Integer)
            Me.imagelistProviderValue = imagelistProvider
            Me.initialCapacityValue = initialCapacity
        End Sub

        ''' <summary>
        ''' The deserialization constructor leaves the provider Nothing, so this method is the only
        ''' way to set it on a deserialized collection.
        ''' </summary>
        Public Sub Initialize(ByVal imagelistProvider As Infragistics.Win.IImageListProvider)
            Me.imagelistProviderValue = imagelistProvider
        End Sub

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public ReadOnly Property ImagelistProvider() As Infragistics.Win.IImageListProvider
            Get
                Return Me.imagelistProviderValue
            End Get
        End Property

        Public Function Clone() As Object Implements ICloneable.Clone
            ' The copy shares the same provider reference and gets a capacity of at least 10: a
            ' source with initialCapacityValue 4 yields 10, and one with 25 yields 25.
            Dim newCollection As AppearancesCollection = New AppearancesCollection(Me.imagelistProviderValue, Math.Max(Me.initialCapacityValue, 10))

            Dim i As Integer
            For i = 0 To Me.Count - 1
                ' Each item is cloned through ICloneable and passed through AddAppearanceHelper,
                ' so the clones point back to the new collection, not this one.
                newCollection.AddAppearanceHelper(CType(CType(Me(i), ICloneable).Clone, Appearance))
            Next i

            Return newCollection
        End Function

        ''' <summary>
        ''' Appends a clone of each source item after the existing items, in source order; nothing
        ''' is removed first, so calling it twice appends the set twice.
        ''' </summary>
        Public Sub CloneAndAppendContents(ByVal source As AppearancesCollection)
            Dim i As Integer
            For i = 0 To source.Count - 1
                Me.AddAppearanceHelper(source(i).Clone(True))
            Next i
        End Sub

        ''' <summary>
        ''' Returns an InternalID not used by any current member, starting from the system tick
        ''' count. The loop body runs before the first test, so the tick value itself is never
        ''' returned: a tick of 500 tries 501, then 502 while those are taken. Zero and
        ''' Int32.MaxValue restart at 1, which keeps the increment from overflowing; a tick of
        ''' Int32.MaxValue gives 1 as the first candidate. Each probe is a linear scan, so the cost
        ''' grows with the count and the number of collisions.
        ''' </summary>
        Friend Function GetUniqueAppearanceID() As Integer
            Dim idToTry As Integer = System.Environment.TickCount

            Do
                If idToTry = 0 OrElse idToTry = Int32.MaxValue Then
                    idToTry = 1
                Else
                    idToTry = idToTry + 1
                End If
            Loop While Me.GetAppearanceFromInternalID(idToTry) IsNot Nothing

            Return idToTry
        End Function

        ''' <summary>
        ''' Linear search that returns the first member whose InternalID matches, or Nothing when
        ''' none does, including on an empty collection.
        ''' </summary>
        Friend Function GetAppearanceFromInternalID(ByVal id As Integer) As Appearance
            Dim i As Integer
            For i = 0 To Me.Count - 1
                If id = Me(i).InternalID Then
                    Return Me(i)
                End If
            Next i

            Return Nothing
        End Function

#Region "Constructor for Deserialization"
        ''' <summary>
        ''' Rebuilds the list from entries written by ISerializable_GetObjectData. Entries are
        ''' classified by their stored type, not their name, so any entry of type Appearance or a
        ''' subclass is added in enumeration order whatever its index name; other entries are
        ''' matched by name.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            Dim enumerator As System.Runtime.Serialization.SerializationInfoEnumerator = info.GetEnumerator()
            Do While enumerator.MoveNext()
                Dim entry As System.Runtime.Serialization.SerializationEntry = enumerator.Current, key As String
                If entry.ObjectType Is GetType(Appearance) OrElse entry.ObjectType.IsSubclassOf(GetType(Appearance)) Then
                    Dim sub1 As Appearance = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Appearance), Nothing), Appearance)
                    ' Add(Object) routes through AddAppearanceHelper, so each restored item gets
                    ' its handler and back-reference; a Nothing result is skipped.
                    If sub1 IsNot Nothing Then Me.Add(sub1)
                Else
                    key = entry.Name
                    If key IsNot Nothing Then
                        ' String.IsInterned returns the pooled instance or Nothing, so the Is
                        ' tests below compare references against interned literals; a name not in
                        ' the pool becomes Nothing and matches neither branch.
                        key = String.IsInterned(key)
                        If key Is "Count" Then
                            ' The stored count can only raise the capacity, never lower it: with
                            ' the default of 10, a stored Count of 3 leaves 10 and a Count of 40
                            ' gives 40.
                            Me.initialCapacityValue = Math.Max(Me.initialCapacityValue, CInt(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Integer), Me.initialCapacityValue)))
                            Continue Do
                        ElseIf key Is TagSerializationName Then
                            DeserializeTag(entry)
                        Else
                            ' Unrecognised names are skipped, including index-named entries whose
                            ' stored type is not Appearance.
                            Continue Do
                        End If
                    End If
                End If
            Loop
        End Sub
#End Region


        ''' <summary>
        ''' Capacity hint returned by InitialCapacity; the deserialized Count can raise it, and
        ''' Clone passes at least 10 to the copy.
        ''' </summary>
        Private initialCapacityValue As Integer = 10


        Private imagelistProviderValue As IImageListProvider = Nothing

#Region "ISerializable Members"
        ''' <summary>
        ''' Writes Count first, then each item under its zero-based index as the name ("0", "1",
        ''' ...), then the tag, and finally calls the overridable GetObjectData so derived classes
        ''' add their entries last.
        ''' </summary>
        Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Count", Me.Count)

            Dim i As Integer
            For i = 0 To Count - 1
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, i.ToString(), Me(i))
            Next i
            Me.SerializeTag(info)
            ' Call virtual overload of GetObjectData.
            Me.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Empty hook called last by ISerializable_GetObjectData; overrides add entries after the
        ''' collection's own.
        ''' </summary>
        Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)

        End Sub
#End Region 'ISerializable Members

#Region "IList Members"
        Public Overrides ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.IList.IsReadOnly
            Get
                Return False
            End Get
        End Property

#Region "IList.this[int]"
        Private Property System_Collections_IList_Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
            Get
                Return MyBase.GetItem(index)
            End Get
            Set(ByVal value As Object)
                ' The value is checked before RemoveAt, so a non-Appearance throws
                ' ArgumentException and leaves the collection unchanged. A valid value replaces
                ' the old item at the same index, detaching the old item and attaching the new
                ' one, and raises two change notifications.
                Dim appr As Appearance = GetAppearanceFromObject(value)
                Me.RemoveAt(index)
                Me.InsertAppearanceHelper(index, appr)
            End Set
        End Property
#End Region

        Public ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Returns the index from InternalAdd; a non-Appearance value throws ArgumentException.
        ''' </summary>
        Public Function Add(ByVal value As Object) As Integer Implements System.Collections.IList.Add
            Return Me.AddAppearanceHelper(Me.GetAppearanceFromObject(value))
        End Function

        Private Sub System_Collections_IList_Remove(ByVal value As Object) Implements System.Collections.IList.Remove
            Me.Remove(GetAppearanceFromObject(value))
        End Sub

#Region "IList.RemoveAt(int)"
        ''' <summary>
        ''' Looks the item up by index and removes it by reference through Remove(Appearance), so it
        ''' is detached the same way as in other removals.
        ''' </summary>
        Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
            Me.Remove(Me(index))
        End Sub
#End Region

        ''' <summary>
        ''' Shared argument check for the IList members; Nothing also fails the TryCast and throws.
        ''' </summary>
        Private Function GetAppearanceFromObject(ByVal value As Object) As Appearance
            Dim appr As Appearance = TryCast(value, Appearance)
            If appr Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_3"))
            End If
            Return appr
        End Function

        Private Sub System_Collections_IList_Insert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
            Me.InsertAppearanceHelper(index, Me.GetAppearanceFromObject(value))
        End Sub

#Region "Insert(int, Appearance)"
        Public Sub Insert(ByVal index As Integer, ByVal value As Appearance)
            ' value is already typed, so here the check only rejects Nothing.
            Me.InsertAppearanceHelper(index, Me.GetAppearanceFromObject(value))
        End Sub
#End Region

#End Region 'IList members

#Region "Properties"
#Region "Item and RO Item Implementations of KeySubObjectsCollectionBase"
        Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As Appearance
            Get
                Return CType(MyBase.GetItem(index), Appearance)
            End Get
        End Property

        Default Public Shadows ReadOnly Property Item(ByVal key As System.String) As Appearance
            Get
                Return CType(MyBase.GetItem(key), Appearance)
            End Get
        End Property
#End Region

#End Region 'Properties

#Region "Methods"
#Region "Addition of objects"
        ''' <summary>
        ''' Creates an unkeyed Appearance, attaches it and returns the instance rather than its
        ''' index.
        ''' </summary>
        Public Function Add() As Appearance
            Dim appr As Appearance = New Appearance()
            Me.AddAppearanceHelper(appr)
            Return appr
        End Function

        Public Function Add(ByVal key As String) As Appearance
            ' The key check runs before any Appearance is created or attached.
            Me.ValidateKeyDoesNotExist(key)

            Dim appr As Appearance = New Appearance(key)
            Me.AddAppearanceHelper(appr)
            Return appr
        End Function

        ''' <summary>
        ''' Attaches the item (event handler and Collection back-reference) before it enters the
        ''' list, then raises one AppearancesCollection notification per addition.
        ''' </summary>
        Private Function AddAppearanceHelper(ByVal appearance As Appearance) As Integer
            AddHandler appearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            appearance.Collection = Me

            Dim index As Integer = MyBase.InternalAdd(appearance)
            MyBase.NotifyPropChange(AppearancePropIds.AppearancesCollection)
            Return index
        End Function

        ''' <summary>
        ''' Same attachment sequence as AddAppearanceHelper, placing the item at index instead of at
        ''' the end.
        ''' </summary>
        Private Sub InsertAppearanceHelper(ByVal index As Integer, ByVal appearance As Appearance)
            AddHandler appearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            appearance.Collection = Me

            MyBase.InternalInsert(index, appearance)
            MyBase.NotifyPropChange(AppearancePropIds.AppearancesCollection)
        End Sub
#End Region

#Region "Clear"
        ''' <summary>
        ''' Detaches every item before InternalClear, because after clearing they can no longer be
        ''' reached through the indexer. One notification is raised for the whole clear, even when
        ''' the collection was already empty.
        ''' </summary>
        Public Sub Clear() Implements System.Collections.IList.Clear
            Dim i As Integer
            For i = 0 To Me.Count - 1
                Me(i).Collection = Nothing
                RemoveHandler Me(i).SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Next i

            MyBase.InternalClear()
            MyBase.NotifyPropChange(AppearancePropIds.AppearancesCollection)
        End Sub
#End Region

#Region "Removal of objects"
        Public Overloads Sub Remove(ByVal value As Appearance)
            ' Nothing is ignored without a notification. The handler and back-reference are
            ' removed before InternalRemove, the reverse of the attachment done when adding.
            If Not value Is Nothing Then
                RemoveHandler value.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                value.Collection = Nothing

                MyBase.InternalRemove(value)
                MyBase.NotifyPropChange(AppearancePropIds.AppearancesCollection)
            End If
        End Sub

        Public Overloads Sub Remove(ByVal key As String)
            Me.Remove(Me(key))
        End Sub

        Public Overloads Sub Remove(ByVal index As Integer)
            Me.Remove(Me(index))
        End Sub
#End Region
#End Region 'Methods

#Region "Overrides and Overload Implementations"
        Protected Overrides ReadOnly Property InitialCapacity() As Integer
            Get
                Return Me.initialCapacityValue
            End Get
        End Property

        ''' <summary>
        ''' Reading returns the base contents; assignment always throws NotSupportedException, so
        ''' items enter only through the methods that attach them.
        ''' </summary>
        Public Overrides Property All() As Object()
            Get
                Return MyBase.All
            End Get
            Set(ByVal value As Object())
                Throw New NotSupportedException
            End Set
        End Property

        ''' <summary>
        ''' Shadows the base enumerator to give a typed Current for code holding an
        ''' AppearancesCollection reference.
        ''' </summary>
        Public Shadows Function GetEnumerator() As AppearanceEnumerator
            Return New AppearanceEnumerator(Me)
        End Function

        ''' <summary>
        ''' Re-raises a member's property change as an AppearancesCollection change carrying the
        ''' member's PropChangeInfo, so listeners on the collection see the nested change.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            MyBase.NotifyPropChange(AppearancePropIds.AppearancesCollection, propChange)
        End Sub
#End Region 'Overrides and Overload Implementations
    End Class

    ''' <summary>
    ''' A custom strongly-typed enumerator for Appearances
    ''' </summary>
    Public Class AppearanceEnumerator
        Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

        Friend Sub New(ByVal appearances As Infragistics.Win.AppearancesCollection)
            MyBase.New(appearances)
        End Sub

        Public Shadows ReadOnly Property Current() As Appearance
            Get
                ' Casts the base IEnumerator.Current; an element that is not an Appearance throws
                ' InvalidCastException.
                Return DirectCast(DirectCast(Me, System.Collections.IEnumerator).Current, Appearance)
            End Get
        End Property
    End Class
#End Region

End Namespace
