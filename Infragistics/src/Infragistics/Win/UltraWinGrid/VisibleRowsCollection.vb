#Region "Imports"

Imports System

Imports Infragistics.Shared
Imports Infragistics.Win
#End Region ' Imports

Namespace Infragistics.Win.UltraWinGrid


	''' <summary>
	''' VisibleRowsCollection class provides the functionality for a collection or objects 
	'''Keyed by VisibleRows
	''' </summary>
	Public Class VisibleRowsCollection
        Inherits SubObjectsCollectionBase

        ''/// <summary>
		''/// Constructor
		''/// </summary>
		''/// <param name="rowScrollRegion"></param>
        Public Sub New(ByVal rowScrollRegion As RowScrollRegion)
            Me._rowScrollRegion = rowScrollRegion
        End Sub ' New

        Private _rowScrollRegion As RowScrollRegion

		''/// <summary>
		''/// The associated rowScrollRegion
		''/// </summary>
		Public ReadOnly Property RowScrollRegion() As RowScrollRegion
			Get
				Return Me._rowScrollRegion
			End Get
		End Property

		''/// <summary>
		''/// Returns true unless an internal copy of the rows is in progress.
		''/// </summary>
        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                ' Reports False only while CopyRowsFromHelper is running; at every other time the
                ' collection reports itself read-only.
                If Me.internalCopyInProgress Then
                    Return False
                End If

                Return True
            End Get
        End Property


		

		''//// <summary>
		''/// Internal method to copy rows from one array to another.
		''/// </summary>
        Friend Sub CopyRowsFromHelper(ByVal source As VisibleRowsCollection)
            ' Set before the clear and bulk assignment below and reset at the end, so the
            ' collection reports as writable only for the length of this copy.
            Me.internalCopyInProgress = True

            ' The rows held before the copy are unhooked from row notifications before they are
            ' replaced.
            Me.InternalClear()
			
            Me.All = source.All

            ' Each row taken over from the source is re-pointed to this collection's scroll
            ' region. The source list is then cleared directly instead of through InternalClear,
            ' because InternalClear would unhook the rows this collection now holds.
            For j As Integer = 0 To Me.Count - 1
                Me.Item(j).InternalSetRowScrollRegion(Me._rowScrollRegion)
            Next j

            ' release all of the VisibleRows
            source.List.Clear()

            Me.internalCopyInProgress = False
        End Sub
		
		Private internalCopyInProgress As Boolean = False

		''/// <summary>
		''/// Indexer. Returns the member of the collection at the supplied index.
		''/// </summary>
		''/// <param name="index">Zero-based index of item to return.</param>
		''/// <returns>The member of the collection at the supplied index.</returns>
		''/// <remarks>Propagate the indexer for the object's internal collection</remarks>
		Default Public ReadOnly Property Item(ByVal index As Integer) As VisibleRow
			Get
				Return CType(Me.GetItem(index), VisibleRow)
			End Get
		End Property

		''/// <summary>
		''/// When deserializing an object, the InitialCapacity property is used to hint 
		''/// to the collection about the number of elements it will hold.
		''/// </summary>
		<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Protected Overrides ReadOnly Property InitialCapacity() As Integer
			Get
				Return 30
			End Get
		End Property

		''' <summary>
		''' Starts True for a new collection; this class only stores the flag and never reads it.
		''' </summary>
		Private _dirty As Boolean = True

		Public Property Dirty() As Boolean
			Get
				Return Me._dirty
			End Get
			Set
				Me._dirty = Value
			End Set
		End Property

		''/// <summary>
		''/// Returns the last VisibleRow object from visible rows.
		''/// </summary>
		Friend ReadOnly Property LastRow() As VisibleRow
			Get
				' Returns Nothing when the collection is empty.
				Dim countVal As Integer = Me.Count
				If countVal > 0 Then
					Return Me.Item(countVal - 1)
				Else
					Return Nothing
				End If
			End Get
		End Property


		''/// <summary>
		''/// Holds reference to the queue that holds the old visible rows for recycling
		''/// </summary>
		Private _cachedVisibleRows As Queue = Nothing

		''/// <summary>
		''/// Get the VisibleRows from the cache collection
		''/// </summary>
		Protected ReadOnly Property CachedVisibleRows() As Queue
			Get
				' The queue is created on first access through this property, with room for 30
				' rows.
				If Me._cachedVisibleRows Is Nothing Then
					' start with 30 (captures most window sizes before resize
					Me._cachedVisibleRows = New Queue(30)
				End If
				Return Me._cachedVisibleRows
			End Get
		End Property

		''/// <summary>
		''/// If more than two VisibleRows are cached, get the oldest VisibleRow from the
		''/// cachedVisibleRow collection and return it; otherwise return a new VisibleRow
		''/// </summary>
		Friend ReadOnly Property VisibleRowFromCache() As VisibleRow
			Get

				' Reads the field rather than the property, so a check alone never creates the
				' queue. A queued row is taken only when three or more are queued, so at least two
				' always stay queued. With 3 queued, one is dequeued and 2 remain; with 2 queued,
				' a new VisibleRow for this region is built.
				If Not Me._cachedVisibleRows Is Nothing AndAlso Me._cachedVisibleRows.Count > 2 Then
					' the first item in the enumeration is the oldest cached visible row
					Return CType(Me._cachedVisibleRows.Dequeue(), VisibleRow)
				Else

					' need to create a new visible row object
					Return New VisibleRow(Me._rowScrollRegion)
				End If
			End Get
		End Property


		''/// <summary>
		''/// Internal method to add a row to a collection VisibleRows
		''/// </summary>
		''/// <param name="visibleRow">The bound row</param>
		Friend Function InternalAdd(ByVal visibleRow As VisibleRow) As Integer
            Return Me.List.Add(visibleRow)
        End Function

		''/// <summary>
		''/// Inserts the VisibleRow in the specified position. Will not fire "Initialize" events.
		''/// </summary>
		''/// <param name="index">Zero-based position where row will be inserted</param>
		''/// <param name="visibleRow">The bound row object to insert</param>
		Friend Overloads Sub InternalInsert(ByVal index As Integer, ByVal visibleRow As VisibleRow)
            MyBase.InternalInsert(index, visibleRow)
        End Sub
		
		''/// <summary>
		''/// Inserts the VisibleRow before an existing row. Will not fire "Initialize" events.
		''/// </summary>
		''/// <param name="visibleRow">The bound row object to insert</param>
		''/// <param name="insertBeforeVisibleRow">An existing row object before which the supplied row will be inserted, if possible.</param>
        Friend Overloads Sub InternalInsert(ByVal visibleRow As VisibleRow, ByVal insertBeforeVisibleRow As VisibleRow)
            ' -1 stands for both a Nothing anchor and an anchor not in this collection; in both
            ' cases the row is appended.
            Dim index As Integer = -1
            If Not insertBeforeVisibleRow Is Nothing Then
                index = Me.IndexOf(insertBeforeVisibleRow)
            End If

            If index >= 0 Then
                Me.InternalInsert(index, visibleRow)
            Else
                Me.InternalAdd(visibleRow)
            End If
        End Sub

		Protected Sub CacheVisibleRowForRecycling(ByVal visibleRow As VisibleRow)
			' Unhooks the row and walks its ParentVisibleRow chain to the top. Ancestors still
			' held in this collection stay hooked; only ancestors outside it are unhooked.
			visibleRow.UnhookFromRowNotifications()

			' also unhook the parent visible rows that are not in this collection
			Dim childVisibleRow As VisibleRow = visibleRow.ParentVisibleRow
			While Not childVisibleRow Is Nothing

				If Not Me.Contains(childVisibleRow) Then
					childVisibleRow.UnhookFromRowNotifications()
				End If

				childVisibleRow = childVisibleRow.ParentVisibleRow

			End While
		End Sub

		Friend Sub InternalRemove(ByVal visibleRow As VisibleRow)
            ' Unhooking happens while the row is still listed, which has no effect on its own
            ' unhooking. A row's ancestors are checked against the list, not the row itself.
            Me.CacheVisibleRowForRecycling(visibleRow)

			Me.List.Remove(visibleRow)
		End Sub

		Friend Sub InternalRemoveAt(ByVal index As Integer)
			' Get the object stored at the given index
			'
            Dim visibleRow As VisibleRow = Me.Item(index)

			' Since the object must really be removed from the collection 
			' before we notify that it's goners, we need to start by removing 
			' it from the list collection. 
			'
			Me.List.RemoveAt(index)

			' The row is unhooked only after it has left the list.
			Me.CacheVisibleRowForRecycling(visibleRow)
		End Sub

		Friend Sub InternalClear()
			' Cache each visible row for recycling, then clear the list.
			'
			For Each visibleRow As VisibleRow In Me
				' Every listed row is unhooked in its own pass. This covers listed ancestors that
				' the parent walk skips because they are still contained.
				Me.CacheVisibleRowForRecycling(visibleRow)
			Next visibleRow

			Me.List.Clear()
		End Sub

		''/// <summary>
		''/// Method to verify if a fixed row exists in the list of visible rows .. 
		''/// </summary>
		Friend Function HasFixedRow() As Boolean
            Dim i As Integer

			For i = 0 To Me.Count - 1
				Dim visibleRow As VisibleRow = Me.Item(i)
				' Entries that are Nothing, or have no Row, count as not fixed.
				Dim row As UltraGridRow = If(visibleRow IsNot Nothing, visibleRow.Row, Nothing)
				If Not row Is Nothing AndAlso row.FixedResolved Then
					Return True
				End If
			Next i

			Return False
		End Function

		Friend Function GetAssociatedVisibleRow(ByVal row As UltraGridRow) As VisibleRow
            ' Returns Nothing when no entry refers to the row.
            Dim index As Integer = Me.IndexOfAssociatedVisibleRow(row)
			If index < 0 Then
				Return Nothing
			Else
				Return Me.Item(index)
			End If
		End Function

		''/// <summary>
		''/// Method to get the first or the last "scrollable" row 
		''/// </summary>
		''/// <param name="first"></param>
		''/// <returns></returns>
		Friend Function GetFirstLastScrollableRow(ByVal first As Boolean, ByVal fullyVisible As Boolean) As VisibleRow
			' Uses ScrollbarVisibility.Check for the fully-visible test.
			Return Me.GetFirstLastScrollableRow(first, fullyVisible, ScrollbarVisibility.Check)
		End Function 'GetFirstLastScrollableRow


		''/// <summary>
		''/// Method to get the first or the last "scrollable" row 
		''//// </summary>
		''/// <param name="first"></param>
		''/// <returns></returns>
		Friend Function GetFirstLastScrollableRow(ByVal first As Boolean, ByVal fullyVisible As Boolean, ByVal colScrollbarVisibility As ScrollbarVisibility) As VisibleRow
            Dim start, [end], inc As Integer

			If first Then
				start = 0
				[end] = Me.Count - 1
				inc = 1

			Else
				start = Me.Count - 1
				[end] = 0
				inc = -1
			End If

			Dim i As Integer = start

			' Walks upward when first is True and downward otherwise. On an empty collection
			' neither condition holds, so Nothing is returned.
			Do While (If(first, i <= [end], i >= [end]))
				Dim visibleRow As VisibleRow = Me.Item(i)
				' Unlike HasFixedRow, this loop requires every entry and its Row to be non-null.
				' With fullyVisible set, partly shown rows are skipped as well, so Nothing can be
				' returned even when scrollable rows exist.
				If Not visibleRow.Row.FixedResolved Then
					' if we're looking for a fully visible row, return the first or last
					' row that is fully visible
					If Not fullyVisible OrElse Me.RowScrollRegion.IsRowFullyVisible(colScrollbarVisibility, visibleRow) Then
						Return visibleRow
					End If
				End If

				i += inc
			Loop

			Return Nothing
		End Function ' GetFirstLastScrollableRow

		''/// <summary>
		''/// Method to get the first scrollable row
		''/// </summary>
		''/// <returns></returns>
		Friend Function GetFirstScrollableRow() As VisibleRow
			Return Me.GetFirstLastScrollableRow(True, False)
		End Function 'GetFirstScrollableRow


		''/// <summary>
		''/// Method to locate a VisibleRow that has the given row as its row ..
		''/// </summary>
		''/// <param name="row"></param>
		''/// <returns></returns>
		Friend Function IndexOfAssociatedVisibleRow(ByVal row As UltraGridRow) As Integer
            Dim i As Integer

			For i = 0 To Me.Count - 1
				Dim visibleRow As VisibleRow = Me.Item(i)

				' Compares by reference and returns the first match. Passing Nothing matches an
				' entry whose Row is Nothing.
				If row Is visibleRow.Row Then
					Return i
				End If
			Next i

			Return -1
		End Function 'IndexOfAssociatedVisibleRow


		''/// <summary>
		''/// Method to verify if an associated visible row exists in the list of visible rows .. 
		''/// </summary>
		Friend Function HasAssociatedVisibleRow(ByVal row As UltraGridRow) As Boolean
			Return Me.IndexOfAssociatedVisibleRow(row) >= 0
		End Function

		''/// <summary>
		''/// Internal method to move a range of VisibleRows to the end. Does not raise events.
		''/// </summary>
		''/// <param name="start">Index of first item to be moved</param>
		''/// <param name="count">Number of items to move</param>
		Friend Sub InternalMoveRowsToEnd(ByVal start As Integer, ByVal count As Integer)
            ' Copies the references to the end first, then removes the originals. Appended items
            ' sit after start + count, so the removed range is unaffected. Example: [A,B,C,D,E]
            ' with start 1 and count 2 becomes [A,B,C,D,E,B,C], then [A,D,E,B,C].
            Dim list As System.Collections.ArrayList = Me.List
            Dim i As Integer
            For i = 0 To count - 1
                list.Add(list(start + i))
            Next i
            ' start + count must not exceed Count. Moved rows are not unhooked, because they stay
            ' in the list.
            list.RemoveRange(start, count)
        End Sub

		Public Overloads Function GetEnumerator() As VisibleRowEnumerator
            Return New VisibleRowEnumerator(Me)
        End Function

		''/// <summary>
		''/// Copies the elements of the VisibleRowsCollection to an array of VisibleRown, starting at a particular array index.
		''/// </summary>
		''/// <param name="array">The one-dimensional array that is the destination of the elements copied from VisibleRowsCollection. The array must have zero-based indexing.</param>
		''/// <param name="index">The zero-based index in array at which copying begins.</param>
        Public Overloads Sub CopyTo(ByVal array() As VisibleRow, ByVal index As Integer)
            MyBase.CopyTo(array, index)
		End Sub 'CopyTo

		''/// <summary>
		''/// The enumerator returned by VisibleRowsCollection.GetEnumerator.
		''/// </summary>
		Public Class VisibleRowEnumerator
            Inherits DisposableObjectEnumeratorBase

            Public Sub New(ByVal visibleRows As VisibleRowsCollection)
                MyBase.New(visibleRows)
            End Sub

			''/// <summary>
			''/// Retrieves the current element in the enumeration.
			''/// </summary>
			Public Shadows ReadOnly Property Current() As VisibleRow
                Get
                    ' Shadows the untyped Current so For Each over this enumerator yields
                    ' VisibleRow without a cast at the call site.
                    Return CType(CType(Me, System.Collections.IEnumerator).Current, VisibleRow)
                End Get
            End Property

        End Class

	End Class

End Namespace
