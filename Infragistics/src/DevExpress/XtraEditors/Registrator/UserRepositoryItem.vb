' UserRepositoryItem is a class-only attribute that just stores a method name string.
' EditorClassInfoCollection keeps a list of EditorClassInfo objects plus two hashtables that index
' them by Name and by EditorType. The CollectionBase insert, remove and clear hooks keep those
' indexes in step with the list. The same hooks set or clear each item's Collection
' back-reference.
Imports System
Namespace DevExpress.XtraEditors.Registrator

    <AttributeUsage(AttributeTargets.Class)> _
    Public Class UserRepositoryItem
        Inherits Attribute
        Private _registratorMethodName As String
        Public Sub New(ByVal registratorMethodName As String)
            _registratorMethodName = registratorMethodName
        End Sub

        Public ReadOnly Property RegistratorMethodName() As String
            Get
                Return _registratorMethodName
            End Get
        End Property
    End Class

    Public Class EditorClassInfoCollection
        Inherits CollectionBase
        Public Sub New()
            _nameHash = New Hashtable()
            _itemTypeHash = New Hashtable()
        End Sub

        Private _nameHash As Hashtable
        Private _itemTypeHash As Hashtable
        Protected Overridable ReadOnly Property NameHash() As Hashtable
            Get
                Return _nameHash
            End Get
        End Property
        Protected Overridable ReadOnly Property ItemTypeHash() As Hashtable
            Get
                Return _itemTypeHash
            End Get
        End Property
        ''' <summary>
        ''' An item with the same name is removed first, so the new one replaces it and is not
        ''' turned away by the Contains check in OnInsert.
        ''' </summary>
        Public Overridable Sub Add(ByVal itemInfo As EditorClassInfo)
            Dim info As EditorClassInfo = Me(itemInfo.Name)
            If info IsNot Nothing Then
                Me.Remove(info)
            End If
            List.Add(itemInfo)
        End Sub
        Public Overridable Sub Remove(ByVal itemInfo As EditorClassInfo)
            List.Remove(itemInfo)
        End Sub
        Default Public Overridable ReadOnly Property Item(ByVal index As Integer) As EditorClassInfo
            Get
                ' List(index) throws for an index outside the list; TryCast gives Nothing for an
                ' entry that is not an EditorClassInfo.
                Return TryCast(List(index), EditorClassInfo)
            End Get
        End Property
        Default Public Overridable ReadOnly Property Item(ByVal name As String) As EditorClassInfo
            Get
                ' Hashtable lookup gives Nothing for an unknown name and throws for a Nothing key.
                Return TryCast(NameHash(name), EditorClassInfo)
            End Get
        End Property
        Public Overridable Function Contains(ByVal name As String) As Boolean
            Return NameHash(name) IsNot Nothing
        End Function
        Public Overridable Function IndexOf(ByVal itemInfo As EditorClassInfo) As Integer
            Return List.IndexOf(itemInfo)
        End Function
        Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal val As [Object])
            Dim classInfo As EditorClassInfo = TryCast(val, EditorClassInfo)
            ' Items that are not EditorClassInfo, already belong to some collection, or have a
            ' name that is already indexed are not added to the indexes and keep their current
            ' back-reference.
            If classInfo Is Nothing OrElse classInfo.Collection IsNot Nothing OrElse Me.Contains(classInfo.Name) Then
                Return
            End If
            OnRealInsert(index, classInfo)
            MyBase.OnInsert(index, val)
        End Sub
        Protected Overridable Sub OnRealInsert(ByVal index As Integer, ByVal classInfo As EditorClassInfo)
            NameHash(classInfo.Name) = classInfo
            ' Indexer assignment overwrites, so when several items share an editor type this entry
            ' points to the one inserted last.
            ItemTypeHash(classInfo.EditorType) = classInfo
            classInfo.Collection = Me
        End Sub
        Protected Overridable Sub OnRealRemove(ByVal index As Integer, ByVal classInfo As EditorClassInfo)
            NameHash.Remove(classInfo.Name)
            ' The type entry is dropped only if it still points to this item. For example, if A
            ' and then B are inserted with type T, T maps to B, and removing A leaves T mapped to
            ' B.
            If ItemTypeHash(classInfo.EditorType) Is classInfo Then
                ItemTypeHash.Remove(classInfo.EditorType)
            End If
            ' The back-reference is cleared only when this collection owns the item, so an item
            ' claimed by another collection keeps its owner.
            If classInfo.Collection Is Me Then
                classInfo.Collection = Nothing
            End If
        End Sub
        Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal val As [Object])
            Dim classInfo As EditorClassInfo = TryCast(val, EditorClassInfo)
            If classInfo IsNot Nothing Then
                OnRealRemove(index, classInfo)
            End If
            MyBase.OnRemoveComplete(index, val)
        End Sub
        Protected Overrides Sub OnClearComplete()
            ' This runs after the list is already empty, so the name index is the only remaining
            ' record of which items to detach; it must be walked before the hashtables are
            ' cleared.
            For Each info As EditorClassInfo In NameHash.Values
                If info.Collection Is Me Then
                    info.Collection = Nothing
                End If
            Next
            NameHash.Clear()
            ItemTypeHash.Clear()
        End Sub
    End Class
End Namespace
