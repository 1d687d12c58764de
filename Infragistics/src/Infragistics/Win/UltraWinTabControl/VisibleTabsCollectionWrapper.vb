#Region "VisibleTabsCollectionWrapper (Internal)"
Namespace Infragistics.Win.UltraWinTabControl

	' This is simply a bridge between the VisibleTabsCollection and the UltraTabsCollection (which uses .NET's Collection).
	' Because we can't change from inheriting Collection, this workaround must be used.

	''' <summary>
	''' This class is not public as interface instance is returned as a part of the public API.
	''' </summary>
	Friend Class VisibleTabsCollectionWrapper
		Implements IList, ICollection, IEnumerable

		Private _visibleTabsCollection As VisibleTabsCollection

		''' <summary>
		''' Each wrapper creates and owns its own VisibleTabsCollection.
		''' </summary>
		Friend Sub New(ByVal owningControl As UltraTabControlBase)
			Me._visibleTabsCollection = New VisibleTabsCollection(owningControl)
		End Sub

#Region "IEnumerable Methods"

		''' <summary>
		''' Members are Private, so they are reachable only through the IList and ICollection
		''' interfaces.
		''' </summary>
		Private Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
			Return Me._visibleTabsCollection.GetEnumerator()
		End Function

#End Region ' IEnumerable Methods

#Region "ICollection Methods"

		Private ReadOnly Property Count() As Integer Implements ICollection.Count
			Get
				Return Me._visibleTabsCollection.Count
			End Get
		End Property

		Private Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
			Me._visibleTabsCollection.List.CopyTo(array, index)
		End Sub

		Private ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
			Get
				Return Me._visibleTabsCollection.List.IsSynchronized
			End Get
		End Property

		Private ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
			Get
				Return Me._visibleTabsCollection.List.SyncRoot
			End Get
		End Property

#End Region ' ICollection Methods

#Region "IList Methods"

		Public Function Add(ByVal value As Object) As Integer Implements System.Collections.IList.Add
			' Add notifies accessibility clients after the change. Clear, Insert, Remove and
			' RemoveAt notify before it.
			Dim retVal As Integer = Me._visibleTabsCollection.List.Add(value)

			' Notify accessibility clients that the tab structure has changed.
			Me.VisibleTabsCollection.TabControl.AccessibilityNotifyClientsInternal( _
				AccessibleEvents.Reorder, -1)

			Return retVal
		End Function

		Private Sub Clear() Implements System.Collections.IList.Clear
			' Notify accessibility clients that the tab structure has changed.
			Me.VisibleTabsCollection.TabControl.AccessibilityNotifyClientsInternal( _
				AccessibleEvents.Reorder, -1)

			Me._visibleTabsCollection.List.Clear()
		End Sub

		Private Function Contains(ByVal value As Object) As Boolean Implements System.Collections.IList.Contains
			Return Me._visibleTabsCollection.List.Contains(value)
		End Function

		Private Property Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
			Get
				Return Me._visibleTabsCollection(index)
			End Get
			Set(ByVal value As Object)
				' Assigning the same reference is skipped. Item assignment never sends an
				' accessibility notification.
				If Not (Me._visibleTabsCollection(index) Is value) Then
					Me._visibleTabsCollection.List(index) = value
				End If
			End Set
		End Property

		Private Function IndexOf(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf
			Return Me._visibleTabsCollection.List.IndexOf(value)
		End Function

		Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
			' Notify accessibility clients that the tab structure has changed.
			Me.VisibleTabsCollection.TabControl.AccessibilityNotifyClientsInternal( _
				AccessibleEvents.Reorder, -1)

			Me._visibleTabsCollection.List.Insert(index, value)
		End Sub

		Private ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
			Get
				' Reports itself as growable and writable, matching Add, Insert and Remove passing
				' through to the list.
				Return False
			End Get
		End Property

		Private ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.IList.IsReadOnly
			Get
				Return False
			End Get
		End Property

		Private Sub Remove(ByVal value As Object) Implements System.Collections.IList.Remove
			' Notify accessibility clients that the tab structure has changed.
			Me.VisibleTabsCollection.TabControl.AccessibilityNotifyClientsInternal( _
				AccessibleEvents.Reorder, -1)

			Me._visibleTabsCollection.List.Remove(value)
		End Sub

		Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
			' Notify accessibility clients that the tab structure has changed.
			Me.VisibleTabsCollection.TabControl.AccessibilityNotifyClientsInternal( _
				AccessibleEvents.Reorder, -1)

			Me._visibleTabsCollection.List.RemoveAt(index)
		End Sub

#End Region ' IList Methods

#Region "Internal Properties"

		Friend ReadOnly Property VisibleTabsCollection() As VisibleTabsCollection
			Get
				Return Me._visibleTabsCollection
			End Get
		End Property


#End Region ' Internal Properties


	End Class

End Namespace ' Infragistics.Win.UltraWinTabControl

#End Region ' VisibleTabsCollectionWrapper (Internal)
