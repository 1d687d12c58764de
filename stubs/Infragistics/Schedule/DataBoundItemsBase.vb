' Stand-in for the rest of the control vendor's DataBoundItemsBase (UltraWinSchedule's DataBindingsBase.vb holds
' only its declaration): the list of a calendar's appointments, notes or owners as data binding sees it. Written
' from its adapters in AppointmentsDataBinding.vb and NotesDataBinding.vb, which override these members.
Namespace Infragistics.Win.UltraWinSchedule

    Partial Friend MustInherit Class DataBoundItemsBase

        ''' <summary>Marks the list (and, if asked, every item) as changed against the bound list.</summary>
        Public MustOverride Sub DirtyList(ByVal dirtyEveryItem As Boolean)
        Public MustOverride Sub Clear() Implements IList.Clear
        Public MustOverride Function Add(ByVal value As Object) As Integer Implements IList.Add
        Public MustOverride ReadOnly Property Count() As Integer Implements ICollection.Count
        Public MustOverride Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
        Public MustOverride Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator

        Default Public Overridable Property Item(ByVal index As Integer) As Object Implements IList.Item
            Get
                Dim i As Integer = 0
                For Each o As Object In Me
                    If i = index Then Return o
                    i += 1
                Next
                Throw New ArgumentOutOfRangeException("index")
            End Get
            Set(ByVal value As Object)
                Throw New NotSupportedException()
            End Set
        End Property

        Public Function Contains(ByVal value As Object) As Boolean Implements IList.Contains
            Return Me.IndexOf(value) >= 0
        End Function

        Public Function IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
            Dim i As Integer = 0
            For Each o As Object In Me
                If Object.Equals(o, value) Then Return i
                i += 1
            Next
            Return -1
        End Function

        Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
            Me.Add(value)
        End Sub

        Public Sub Remove(ByVal value As Object) Implements IList.Remove
            Dim i As Integer = Me.IndexOf(value)
            If i >= 0 Then Me.RemoveAt(i)
        End Sub

        Public ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property IsReadOnly() As Boolean Implements IList.IsReadOnly
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
            Get
                Return Me
            End Get
        End Property

        Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
            For Each o As Object In Me
                array.SetValue(o, index)
                index += 1
            Next
        End Sub

    End Class

End Namespace
