' Stand-in for the control vendor's SparseArray (Infragistics.Shared), which is not in the code base.
' Written from the callers in Infragistics: a list whose items are made on first use through a callback, and which counts the scroll positions (ISparseArrayMultiItem.ScrollCount) of its items; an item not made yet counts as one.
Namespace Infragistics.Shared

    Public Class SparseArray
        Implements IEnumerable

        Private ReadOnly _items As New ArrayList()
        Private ReadOnly _ownerData As New Hashtable()

        Public Sub New()
        End Sub

        Public Sub New(ByVal manageScrollCounts As Boolean, ByVal factor As Integer, ByVal growthFactor As Single)
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return Me._items.Count
            End Get
        End Property

        Default Public Property Item(ByVal index As Integer) As Object
            Get
                Return Me._items(index)
            End Get
            Set(ByVal value As Object)
                Me._items(index) = value
                If value IsNot Nothing Then Me.SetOwnerData(value, index)
                Me.DirtyScrollCountInfo()
            End Set
        End Property

        Protected Overridable Function GetOwnerData(ByVal item As Object) As Object
            Return Me._ownerData(item)
        End Function

        Protected Overridable Sub SetOwnerData(ByVal item As Object, ByVal ownerData As Object)
            Me._ownerData(item) = ownerData
        End Sub

        Protected Overridable Sub OnScrollCountChanged()
        End Sub

        Public Sub DirtyScrollCountInfo()
            Me.OnScrollCountChanged()
        End Sub

        Public Sub NotifyItemScrollCountChanged(ByVal item As ISparseArrayMultiItem)
            Me.OnScrollCountChanged()
        End Sub

        Private Shared Function ScrollCountOf(ByVal item As Object) As Integer
            Dim multi As ISparseArrayMultiItem = TryCast(item, ISparseArrayMultiItem)
            If item Is Nothing Then Return 1
            If multi Is Nothing Then Return 1
            Return multi.ScrollCount
        End Function

        Public Function GetItem(ByVal index As Integer, ByVal createCallback As ICreateItemCallback) As Object
            Dim item As Object = Me._items(index)
            If item Is Nothing AndAlso createCallback IsNot Nothing Then
                item = createCallback.CreateItem(Me, index)
                If item IsNot Nothing Then Me._items(index) = item
            End If
            Return item
        End Function

        Public Function GetVisibleCount() As Integer
            Dim n As Integer = 0
            For Each o As Object In Me._items
                If ScrollCountOf(o) > 0 Then n += 1
            Next
            Return n
        End Function

        Public Function GetScrollCount() As Integer
            Dim n As Integer = 0
            For Each o As Object In Me._items
                n += ScrollCountOf(o)
            Next
            Return n
        End Function

        Public Function IndexOf(ByVal item As Object) As Integer
            Return Me._items.IndexOf(item)
        End Function

        Public Function GetVisibleIndexOf(ByVal item As ISparseArrayMultiItem) As Integer
            Dim n As Integer = 0
            For Each o As Object In Me._items
                If o Is item Then Return If(ScrollCountOf(o) > 0, n, -1)
                If ScrollCountOf(o) > 0 Then n += 1
            Next
            Return -1
        End Function

        Public Function GetScrollIndexOf(ByVal item As ISparseArrayMultiItem) As Integer
            Dim n As Integer = 0
            For Each o As Object In Me._items
                If o Is item Then Return n
                n += ScrollCountOf(o)
            Next
            Return -1
        End Function

        Public Function GetItemAtVisibleIndex(ByVal visibleIndex As Integer, ByVal createCallback As ICreateItemCallback) As Object
            Dim n As Integer = 0
            For i As Integer = 0 To Me._items.Count - 1
                If ScrollCountOf(Me._items(i)) > 0 Then
                    If n = visibleIndex Then Return Me.GetItem(i, createCallback)
                    n += 1
                End If
            Next
            Return Nothing
        End Function

        Public Function GetItemAtVisibleIndexOffset(ByVal startItem As Object, ByVal offset As Integer, ByVal createCallback As ICreateItemCallback) As Object
            Dim start As Integer = Me.GetVisibleIndexOf(TryCast(startItem, ISparseArrayMultiItem))
            If start < 0 Then Return Nothing
            Return Me.GetItemAtVisibleIndex(start + offset, createCallback)
        End Function

        Public Function GetItemAtScrollIndex(ByVal scrollIndex As Integer, ByVal createCallback As ICreateItemCallback) As Object
            Dim n As Integer = 0
            For i As Integer = 0 To Me._items.Count - 1
                Dim c As Integer = ScrollCountOf(Me._items(i))
                If scrollIndex < n + c Then Return Me.GetItem(i, createCallback)
                n += c
            Next
            Return Nothing
        End Function

        Public Sub Add(ByVal item As Object)
            Me.Insert(Me._items.Count, item)
        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal item As Object)
            Me._items.Insert(index, item)
            Me.DirtyScrollCountInfo()
        End Sub

        Public Sub Remove(ByVal item As Object)
            Me._items.Remove(item)
            Me.DirtyScrollCountInfo()
        End Sub

        Public Sub RemoveAt(ByVal index As Integer)
            Me._items.RemoveAt(index)
            Me.DirtyScrollCountInfo()
        End Sub

        Public Sub Clear()
            Me._items.Clear()
            Me.DirtyScrollCountInfo()
        End Sub

        Public Sub Expand(ByVal count As Integer)
            For i As Integer = 1 To count
                Me._items.Add(Nothing)
            Next
            Me.DirtyScrollCountInfo()
        End Sub

        Public Function ToArray(ByVal type As Type) As Array
            Return Me._items.ToArray(type)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me._items.GetEnumerator()
        End Function
    End Class

End Namespace
