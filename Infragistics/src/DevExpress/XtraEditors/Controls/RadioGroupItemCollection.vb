' Holds RadioGroupItem objects in a CollectionBase list and reports each change through the
' CollectionChanged event. The insert, remove and set hooks attach or detach OnItemChanged on each
' item's Changed event, so an edit inside an item also comes out as a Refresh notification.
' BeginUpdate and EndUpdate nest through a counter. While the counter is nonzero, every
' notification is dropped, and the EndUpdate that brings it back to zero raises a single Refresh.
' Assign, AddRange and clearing use this to batch their work.
Imports System
Imports System.ComponentModel
Namespace DevExpress.XtraEditors.Controls
    <ListBindable(False)> _
    Public Class RadioGroupItemCollection
        Inherits CollectionBase
        Public Event CollectionChanged As CollectionChangeEventHandler
        Friend Sub New()
        End Sub
        Default Public Property Item(ByVal index As Integer) As RadioGroupItem
            Get
                Return TryCast(List(index), RadioGroupItem)
            End Get
            Set(ByVal value As RadioGroupItem)
                List(index) = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the first item whose Value equals the argument, or Nothing. An item with a
        ''' Nothing Value matches only a Nothing argument, so Equals is never called on Nothing.
        ''' </summary>
        Public Function GetItemByValue(ByVal value As Object) As RadioGroupItem
            For Each li As RadioGroupItem In Me.List
                If li.Value Is Nothing Then
                    If value Is Nothing Then Return li
                ElseIf li.Value.Equals(value) Then
                    Return li
                End If
            Next li
            Return Nothing
        End Function
        ''' <summary>
        ''' Uses the same matching rule as GetItemByValue but returns the position, with -1 meaning
        ''' no match.
        ''' </summary>
        Public Function GetItemIndexByValue(ByVal value As Object) As Integer
            For i As Integer = 0 To Count - 1
                Dim row As RadioGroupItem = Me(i)
                If row.Value Is Nothing Then
                    If value Is Nothing Then Return i
                ElseIf row.Value.Equals(value) Then
                    Return i
                End If
            Next i
            Return -1
        End Function

        ''' <summary>
        ''' A Nothing source leaves the collection unchanged. Otherwise the collection is replaced
        ''' with the Clone() of each source item, not the source items themselves.
        ''' </summary>
        Public Overridable Sub Assign(ByVal collection As RadioGroupItemCollection)
            If collection Is Nothing Then
                Return
            End If
            ' The Finally block always restores the counter. Without it, an exception in Add would
            ' leave notifications suppressed for good.
            BeginUpdate()
            Try
                Me.Clear()
                For i As Integer = 0 To collection.Count - 1
                    Add(TryCast(collection(i).Clone(), RadioGroupItem))
                Next i
            Finally
                EndUpdate()
            End Try
        End Sub
        Public Overridable Sub AddRange(ByVal items As RadioGroupItem())
            BeginUpdate()
            Try
                For Each it As RadioGroupItem In items
                    Add(it)
                Next it
            Finally
                EndUpdate()
            End Try
        End Sub

        Public Overridable Sub Add(ByVal item As RadioGroupItem)
            Me.List.Add(item)
        End Sub

        Public Overridable Sub Insert(ByVal index As Integer, ByVal item As RadioGroupItem)
            Me.List.Insert(index, item)
        End Sub

        Public Overridable Sub Remove(ByVal item As RadioGroupItem)
            Me.List.Remove(item)
        End Sub

        Public Function IndexOf(ByVal item As RadioGroupItem) As Integer
            Return Me.List.IndexOf(item)
        End Function

        ''' <summary>
        ''' Nesting depth of BeginUpdate calls. RaiseCollectionChanged tests for a nonzero value, so
        ''' a negative count also suppresses events.
        ''' </summary>
        Private lockUpdate As Integer = 0
        Public Overridable Sub BeginUpdate()
            lockUpdate += 1
        End Sub

        Public Overridable Sub EndUpdate()
            lockUpdate -= 1
            ' For example, two BeginUpdate calls give 2. The first EndUpdate gives 1 and raises
            ' nothing. The second gives 0 and raises one Refresh with a Nothing element.
            If lockUpdate = 0 Then
                RaiseCollectionChanged(New CollectionChangeEventArgs(CollectionChangeAction.Refresh, Nothing))
            End If
        End Sub

        ''' <summary>
        ''' Subscribing here lets a change inside the item be forwarded as a collection Refresh
        ''' through OnItemChanged.
        ''' </summary>
        Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
            Dim item As RadioGroupItem = TryCast(value, RadioGroupItem)
            AddHandler item.Changed, AddressOf OnItemChanged
            RaiseCollectionChanged(New CollectionChangeEventArgs(CollectionChangeAction.Add, value))
        End Sub

        Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
            Dim item As RadioGroupItem = TryCast(value, RadioGroupItem)
            RemoveHandler item.Changed, AddressOf OnItemChanged
            RaiseCollectionChanged(New CollectionChangeEventArgs(CollectionChangeAction.Remove, value))
        End Sub

        ''' <summary>
        ''' Replacing an item moves the Changed subscription from the old item to the new one and is
        ''' reported as a Refresh, not as a Remove plus an Add.
        ''' </summary>
        Protected Overrides Sub OnSetComplete(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
            Dim item As RadioGroupItem = TryCast(oldValue, RadioGroupItem)
            RemoveHandler item.Changed, AddressOf OnItemChanged
            item = TryCast(newValue, RadioGroupItem)
            AddHandler item.Changed, AddressOf OnItemChanged
            RaiseCollectionChanged(New CollectionChangeEventArgs(CollectionChangeAction.Refresh, newValue))
        End Sub

        ''' <summary>
        ''' Items are removed one at a time, from the end so the remaining indices stay valid. This
        ''' routes each item through OnRemoveComplete, which detaches its Changed handler. The
        ''' Remove notifications are muted by the batch, so EndUpdate raises one Refresh, and
        ''' OnClearComplete then raises another.
        ''' </summary>
        Protected Overrides Sub OnClear()
            If Me.Count = 0 Then
                Return
            End If
            BeginUpdate()
            Try
                For i As Integer = Me.Count - 1 To 0 Step -1
                    Me.RemoveAt(i)
                Next i
            Finally
                EndUpdate()
            End Try
        End Sub

        Protected Overrides Sub OnClearComplete()
            RaiseCollectionChanged(New CollectionChangeEventArgs(CollectionChangeAction.Refresh, Nothing))
        End Sub

        Protected Overridable Sub OnItemChanged(ByVal sender As Object, ByVal e As EventArgs)
            RaiseCollectionChanged(New CollectionChangeEventArgs(CollectionChangeAction.Refresh, sender))
        End Sub

        ''' <summary>
        ''' Every notification passes through here, which is why the update counter can suppress all
        ''' of them.
        ''' </summary>
        Protected Overridable Sub RaiseCollectionChanged(ByVal e As CollectionChangeEventArgs)
            If lockUpdate <> 0 Then
                Return
            End If
            RaiseEvent CollectionChanged(Me, e)
        End Sub
    End Class
End Namespace
