Imports System
Imports System.Collections
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule
	''' <summary>
	''' collection ontaining associated InViewColumns for the UltraDayView
	''' </summary>
	Public Class InViewColumnsCollection
		Inherits SubObjectsCollectionBase

#Region "Data Members"
		Private parentDayView As UltraDayView
#End Region

#Region "Constructor/Destructor"
		Friend Sub New(dayView As UltraDayView)
			Me.parentDayView = dayView
		End Sub 'New
#End Region

#Region "Overrides"
		''' <summary>
		''' Gets the number of elements contained in the Collection.
		''' </summary>
		Public Overrides ReadOnly Property Count() As Int32
			Get
				' Every read first resizes the list to the day view's current InViewColumnCount,
				' so the count follows scrolling and resizing.
				SynchronizeCount()

				Return MyBase.Count
			End Get
		End Property

		''' <summary>
		''' Gets the element at the specified index.
		''' </summary>
		''' <param name="index">The index from which to obtain the element.</param>
		''' <returns>The value of the element.</returns>
		Public Overrides Function GetItem(index As Int32) As Object
			' Same resync as Count, so an index that is valid for the view is valid here.
			SynchronizeCount()

			Return MyBase.GetItem(index)
		End Function 'GetItem

		''' <summary>
		''' Gets the initial capacity of the collection.
		''' </summary>
		Protected Overrides ReadOnly Property InitialCapacity() As Int32
			Get
				Return 20
			End Get
		End Property

		''' <summary>
		''' Indicates whether items can be added or removed from the collection.
		''' </summary>
		Public Overrides ReadOnly Property IsReadOnly() As Boolean
			Get
				' Items are never added or removed by callers; only SynchronizeCount changes the
				' list.
				Return True
			End Get
		End Property

#End Region

#Region "Properties"

		''' <summary>
		''' Returns the associated DayView to which this collection is associated with.
		''' </summary>
		Public ReadOnly Property DayView() As UltraDayView
			Get
				Return Me.parentDayView
			End Get
		End Property

		''' <summary>
		''' accesses a InViewColumn at a given index
		''' </summary>
		Default Public ReadOnly Property Item(index As Int32) As InViewColumn
			Get
				Return TryCast(GetItem(index), InViewColumn)
			End Get
		End Property

		''' <summary>
		''' accesses a given InViewColumn
		''' </summary>
		Default Public ReadOnly Property Item([date] As Date, owner As Owner) As InViewColumn
			Get
				Dim index As Int32 = IndexOf([date], owner)
				' Returns Nothing rather than throwing when the date/owner pair is not in view.
				Return If((index < 0), Nothing, TryCast(GetItem(index), InViewColumn))
			End Get
		End Property

#End Region

#Region "Methods"

		''' <summary>
		''' Determines whether the provided column is in the collection
		''' </summary>
		''' <param name="date"></param>
		''' <returns></returns>
		Public Function Contains([date] As Date, owner As Owner) As Boolean
			Dim index As Int32 = IndexOf([date], owner)
			Return index >= 0
		End Function

		''' <summary>
		''' Returns an enumeration of owners in this collection
		''' </summary>
		''' <returns></returns>
        Public Function GetEnumerator() As InViewColumnEnumerator
            SynchronizeCount()

            Return New InViewColumnEnumerator(Me)
        End Function

        ''' <summary>
        ''' returns the index of the given InViewColumn
        ''' </summary>
        ''' <returns></returns>
        Public Overloads Function IndexOf([date] As Date, owner As Owner) As Int32
            SynchronizeCount()

            Dim logicalIndex As Int32 = Me.parentDayView.GetLogicalColumnIndex([date], owner)
            ' Fast path matching InViewColumn.LogicalIndex. For example, logical 7 minus scroll 5
            ' gives slot 2, kept only if it falls inside the in-view list.
            If parentDayView.ColumnScrollingResolved = DayViewColumnScrolling.ColumnsAcrossGroups OrElse parentDayView.LogicalGroupCount = 1 Then
                Dim index As Int32 = (logicalIndex - parentDayView.ColumnScrollPosition)
                If index >= 0 AndAlso index < MyBase.List.Count Then
                    Return index
                Else
                    Return -1
                End If
            Else

                ' With per-group scrolling one logical index can map to several slots, so each
                ' column's LogicalIndex is scanned. List.Count avoids another resync.
                For i As Int32 = 0 To MyBase.List.Count - 1
                    If Item(i).LogicalIndex = logicalIndex Then
                        Return i
                    End If
                Next i
                Return -1
            End If


        End Function

#End Region

#Region "Private Methods"

		''' <summary>
		''' Brings the list to the view's column count. Surviving columns keep their identity and
		''' slot, which keeps their cached indexes valid.
		''' </summary>
		Private Sub SynchronizeCount()
			Dim inViewColumnCount As Int32 = parentDayView.InViewColumnCount
			Dim existingCount As Int32 = MyBase.List.Count

			If inViewColumnCount = existingCount Then
				Return
			End If

			If existingCount > inViewColumnCount Then
				' Trimming only from the end leaves the remaining InViewColumn instances at their
				' old positions.
				MyBase.List.RemoveRange(inViewColumnCount, existingCount - inViewColumnCount)
			Else
				' VB array bounds are inclusive, hence the -1. For example, 4 existing and 7
				' needed gives bound 2, so 3 new columns.
				Dim columns As InViewColumn() = New InViewColumn(inViewColumnCount - existingCount - 1) {}
				For i As Int32 = 0 To columns.Length - 1
					columns(i) = New InViewColumn(Me)
				Next
				MyBase.List.AddRange(columns)
			End If
		End Sub 'SynchronizeCount

#End Region

		''' <summary>
		''' Enumerator for InViewColumns
		''' </summary>
		Public Class InViewColumnEnumerator
			Inherits DisposableObjectEnumeratorBase

#Region "Constructor/Destructor"
			Friend Sub New(owners As InViewColumnsCollection)
				MyBase.New(owners)

			End Sub 'New

#End Region

#Region "Accessors"
			''' <summary>
			''' gets the current InViewColumn
			''' </summary>
			Public Shadows ReadOnly Property Current() As InViewColumn
				Get
                    ' Items are only ever InViewColumn (see SynchronizeCount), so the cast holds.
                    Return DirectCast(DirectCast(Me, IEnumerator).Current, InViewColumn)
                End Get
			End Property

#End Region

		End Class 'InViewColumnEnumerator 

	End Class 'InViewColumnsCollection 
End Namespace
