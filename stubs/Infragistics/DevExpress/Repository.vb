' Stand-in for the other vendor's repository support that Infragistics' EditorsRepository.vb, AppearanceOptions.vb and
' BaseTabHitInfo.vb use (DevExpress.XtraEditors.Repository: RepositoryItemCollection, a list of repository
' items that reports their changes, IEditorsRepository and the item-changed delegate;
' DevExpress.Utils.Controls.BaseOptions, a set of options with change notice; the serialization attribute
' XtraSerializableProperty; DevExpress.XtraTab.ViewInfo.XtraTabHitTest). Written from the callers in Infragistics'
' DevExpress folder.
Imports System.ComponentModel

Namespace DevExpress.XtraEditors.Repository

    Public Delegate Sub RepositoryItemChangedEventHandler(ByVal sender As Object, ByVal e As RepositoryItemChangedEventArgs)

    ''' <summary>Marks a store of repository items that several editors share.</summary>
    Public Interface IEditorsRepository
    End Interface

    ''' <summary>Repository items; CollectionChanged follows additions and removals, ItemPropertiesChanged
    ''' each item's own changes.</summary>
    <ListBindable(False)> _
    Public Class RepositoryItemCollection
        Inherits CollectionBase

        Public Event CollectionChanged As CollectionChangeEventHandler
        Public Event ItemPropertiesChanged As RepositoryItemChangedEventHandler

        Default Public ReadOnly Property Item(ByVal index As Integer) As RepositoryItem
            Get
                Return CType(List(index), RepositoryItem)
            End Get
        End Property

        Public Function Add(ByVal item As RepositoryItem) As Integer
            If List.Contains(item) Then Return List.IndexOf(item)
            Return List.Add(item)
        End Function

        Public Sub Remove(ByVal item As RepositoryItem)
            If List.Contains(item) Then List.Remove(item)
        End Sub

        Public Function Contains(ByVal item As RepositoryItem) As Boolean
            Return List.Contains(item)
        End Function

        Private Sub OnItemChanged(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent ItemPropertiesChanged(Me, New RepositoryItemChangedEventArgs(CType(sender, RepositoryItem)))
        End Sub

        Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
            AddHandler CType(value, RepositoryItem).PropertiesChanged, AddressOf OnItemChanged
            RaiseEvent CollectionChanged(Me, New CollectionChangeEventArgs(CollectionChangeAction.Add, value))
        End Sub

        Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
            RemoveHandler CType(value, RepositoryItem).PropertiesChanged, AddressOf OnItemChanged
            RaiseEvent CollectionChanged(Me, New CollectionChangeEventArgs(CollectionChangeAction.Remove, value))
        End Sub

        Protected Overrides Sub OnClear()
            For Each item As RepositoryItem In InnerList
                RemoveHandler item.PropertiesChanged, AddressOf OnItemChanged
            Next
        End Sub

        Protected Overrides Sub OnClearComplete()
            RaiseEvent CollectionChanged(Me, New CollectionChangeEventArgs(CollectionChangeAction.Refresh, Nothing))
        End Sub
    End Class

End Namespace

Namespace DevExpress.Utils.Controls

    ''' <summary>An option that changed: its name and its old and new values.</summary>
    Public Class BaseOptionChangedEventArgs
        Inherits EventArgs
        Private _name As String
        Private _oldValue As Object
        Private _newValue As Object

        Public Sub New(ByVal name As String, ByVal oldValue As Object, ByVal newValue As Object)
            _name = name
            _oldValue = oldValue
            _newValue = newValue
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property OldValue() As Object
            Get
                Return _oldValue
            End Get
        End Property

        Public ReadOnly Property NewValue() As Object
            Get
                Return _newValue
            End Get
        End Property
    End Class

    Public Delegate Sub BaseOptionChangedEventHandler(ByVal sender As Object, ByVal e As BaseOptionChangedEventArgs)

    ''' <summary>A set of options; Changed follows each change (held back between BeginUpdate and EndUpdate).</summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class BaseOptions
        Private _lockUpdate As Integer

        Public Event Changed As BaseOptionChangedEventHandler

        Public Overridable Sub Assign(ByVal options As BaseOptions)
        End Sub

        Public Sub BeginUpdate()
            _lockUpdate += 1
        End Sub

        Public Sub EndUpdate()
            _lockUpdate -= 1
            If _lockUpdate = 0 Then OnChanged(New BaseOptionChangedEventArgs(String.Empty, Nothing, Nothing))
        End Sub

        Protected Overridable Sub OnChanged(ByVal e As BaseOptionChangedEventArgs)
            If _lockUpdate = 0 Then RaiseEvent Changed(Me, e)
        End Sub
    End Class

End Namespace

Namespace DevExpress.Utils.Serializing

    ''' <summary>Marks a property for the layout serializer.</summary>
    <AttributeUsage(AttributeTargets.Property)> _
    Public Class XtraSerializableProperty
        Inherits Attribute
    End Class

End Namespace

Namespace DevExpress.XtraTab.ViewInfo

    Partial Public Class BaseTabHitInfo

        ''' <summary>Resets the hit to nothing (an invalid point).</summary>
        Public Sub Clear()
            HitPoint = New Point(-10000, -10000)
            fPage = Nothing
            fHitTest = XtraTabHitTest.None
        End Sub
    End Class

    Public Enum XtraTabHitTest
        None = 0
        PageHeader = 1
        PageClient = 2
        PageHeaderButtons = 3
    End Enum

End Namespace
