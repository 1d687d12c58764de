' EditorsRepositoryBase owns a RepositoryItemCollection and raises the collection's
' CollectionChanged and ItemPropertiesChanged events again with itself as sender.
' DefaultEditorsRepository maps a data type to one of three cached editor kinds. It creates each
' item on first request and adds it to Items. It drops cache entries when their item is removed or
' the collection is refreshed, so the next request builds a new one.
Imports System.ComponentModel

Namespace DevExpress.XtraEditors.Repository


    <ToolboxItem(False)> _
    Public Class EditorsRepositoryBase
        Inherits System.ComponentModel.Component
        Implements IEditorsRepository
        Protected fItems As RepositoryItemCollection
        Public Sub New()
            fItems = New RepositoryItemCollection
            ' These handlers are wired in the base constructor, so subclass overrides such as the
            ' cache upkeep in DefaultEditorsRepository receive every later collection event.
            AddHandler Items.CollectionChanged, AddressOf OnItems_CollectionChanged
            AddHandler Items.ItemPropertiesChanged, AddressOf OnItems_PropertiesChanged
        End Sub
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                ' Items are cleared only on an explicit Dispose, not on the finalizer path.
                Items.Clear()
            End If
            MyBase.Dispose(disposing)
        End Sub
        <Description("Provides access to the collection of repository items stored by the repository.")> _
        Public Overridable ReadOnly Property Items() As RepositoryItemCollection
            Get
                Return fItems
            End Get
        End Property

        Public Event PropertiesChanged As RepositoryItemChangedEventHandler
        Public Event CollectionChanged As System.ComponentModel.CollectionChangeEventHandler

        Protected Overridable Sub OnItems_CollectionChanged(ByVal sender As Object, ByVal e As System.ComponentModel.CollectionChangeEventArgs)
            RaiseEvent CollectionChanged(Me, e)
        End Sub

        Protected Overridable Sub OnItems_PropertiesChanged(ByVal sender As Object, ByVal e As RepositoryItemChangedEventArgs)
            RaiseEvent PropertiesChanged(Me, e)
        End Sub
    End Class

    <ToolboxItem(False)> _
    Public Class DefaultEditorsRepository
        Inherits EditorsRepositoryBase
        Private _editorsHash As Hashtable
        Public Sub New()
            _editorsHash = New Hashtable
        End Sub
        Public Overridable Function GetRepositoryItem(ByVal type As Type) As RepositoryItem
            ' DateTime maps to the date editor, Boolean to the check editor, and every other type,
            ' for example Integer or String, to the text editor; a Nothing type throws here.
            If type.Equals(GetType(DateTime)) Then
                Return GetRepositoryItem(DefaultEditor.Date)
            End If
            If type.Equals(GetType(Boolean)) Then
                Return GetRepositoryItem(DefaultEditor.Check)
            End If
            Return GetRepositoryItem(DefaultEditor.Text)
        End Function
        Protected Overridable ReadOnly Property EditorsHash() As Hashtable
            Get
                Return _editorsHash
            End Get
        End Property
        Protected Overridable Function GetRepositoryItem(ByVal type As DefaultEditor) As RepositoryItem
            ' After the first request the cached instance is returned, so two DateTime requests
            ' get the same RepositoryItemDateEdit.
            Dim item As RepositoryItem = TryCast(EditorsHash(type), RepositoryItem)
            If item Is Nothing Then
                Select Case type
                    Case DefaultEditor.Check
                        item = New RepositoryItemCheckEdit()
                    Case DefaultEditor.Date
                        item = New RepositoryItemDateEdit()
                    Case Else
                        item = New RepositoryItemTextEdit()
                End Select
                ' The item is added to Items before it is cached; the Add event this may raise is
                ' passed on unchanged by the override below.
                Me.Items.Add(item)
                EditorsHash(type) = item
            End If
            Return item
        End Function
        Protected Overridable Sub RemoveHashItem(ByVal val As Object)
            Dim removingKey As Object = Nothing
            ' The cache is keyed by the enum and not by the item, so finding the key needs a
            ' linear scan. The removal waits until after the loop because changing a Hashtable
            ' while enumerating it throws.
            For Each de As DictionaryEntry In EditorsHash
                If de.Value Is val Then
                    removingKey = de.Key
                    Exit For
                End If
            Next de
            If removingKey IsNot Nothing Then
                EditorsHash.Remove(removingKey)
            End If
        End Sub
        Protected Overrides Sub OnItems_CollectionChanged(ByVal sender As Object, ByVal e As System.ComponentModel.CollectionChangeEventArgs)
            ' The cache is updated before the base re-raises the event, so listeners that call
            ' GetRepositoryItem get a new item instead of the removed one.
            If e.Action = System.ComponentModel.CollectionChangeAction.Remove AndAlso EditorsHash.ContainsValue(e.Element) Then
                RemoveHashItem(e.Element)
            End If
            If e.Action = System.ComponentModel.CollectionChangeAction.Refresh Then
                EditorsHash.Clear()
            End If
            MyBase.OnItems_CollectionChanged(sender, e)
        End Sub


        ''' <summary>
        ''' These are the cache keys; any value other than Check or Date falls to the text editor in
        ''' GetRepositoryItem.
        ''' </summary>
        Protected Enum DefaultEditor
            [Text] = 0
            [Date] = 1
            [Check] = 2
        End Enum

    End Class
End Namespace
