' A sparse array that holds the rows of one RowsCollection, keeps visible and scroll counts for
' them, and creates rows only when they are first needed. Every count, index and lookup query
' first calls VerifyAgainstScrollVersion. That method compares the layout's
' ScrollableRowCountVersion with a stored version and clears cached scroll info when the two
' differ. Missing rows are built through this class's own ICreateItemCallback from the unsorted
' rows. Scroll count changes are passed up through DirtyParentRowScrollCount.
Imports System
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinGrid
	Friend Class ScrollCountManagerSparseArray
		Inherits SparseArray
		Implements ICreateItemCallback

		''' <summary>
		''' Starts at -1 and stays there if the owner has no layout at construction, so the first
		''' query with a layout present clears the cached counts.
		''' </summary>
		Private verifiedScrollCountVersion As Integer = -1

		Private ownerRowsCollection As RowsCollection = Nothing

		Friend Sub New(ByVal ownerRowsCollection As RowsCollection)
			MyBase.New(True, 40, 0.2F)

			If ownerRowsCollection Is Nothing Then
				Throw New ArgumentNullException("ownerRowsCollection")
			End If

			Me.ownerRowsCollection = ownerRowsCollection

			If Not Me.ownerRowsCollection.Layout Is Nothing Then
				Me.verifiedScrollCountVersion = Me.ownerRowsCollection.Layout.ScrollableRowCountVersion
			End If
		End Sub


		Friend Sub DirtyScrollCount()
			' Moving the stored version away from the layout's forces the next query to clear the
			' cached info. For example, if both are 5, the stored value becomes 4, and the next
			' check sees 5 <> 4, clears the info and stores 5 again.
			Me.verifiedScrollCountVersion -= 1
			Me.ownerRowsCollection.DirtyParentRowScrollCount()
		End Sub

		Private Sub VerifyAgainstScrollVersion()
			' The owner collection must be brought up to date before its cached counts are
			' trusted.
			Me.ownerRowsCollection.EnsureNotDirty()
			Dim layout As UltraGridLayout = Me.ownerRowsCollection.Layout

			If Not layout Is Nothing AndAlso layout.ScrollableRowCountVersion <> Me.verifiedScrollCountVersion Then
				Me.DirtyScrollCountInfo()
				Me.verifiedScrollCountVersion = layout.ScrollableRowCountVersion
			End If
		End Sub

		''' <summary>
		''' The array keeps its per-item bookkeeping on the row itself, in
		''' sortedRows_SparseArrayOwnerData.
		''' </summary>
		Protected Overrides Function GetOwnerData(ByVal item As Object) As Object
			Return CType(item, UltraGridRow).sortedRows_SparseArrayOwnerData
		End Function

		Protected Overrides Sub SetOwnerData(ByVal item As Object, ByVal ownerData As Object)
			CType(item, UltraGridRow).sortedRows_SparseArrayOwnerData = ownerData
		End Sub

		Friend ReadOnly Property VisibleCount() As Integer
			Get
				Me.VerifyAgainstScrollVersion()
				Return Me.GetVisibleCount()
			End Get
		End Property

		Friend ReadOnly Property ScrollCount() As Integer
			Get
				Me.VerifyAgainstScrollVersion()
				Return Me.GetScrollCount()
			End Get
		End Property

		Friend Overloads Function GetItem(ByVal index As Integer, ByVal create As Boolean) As UltraGridRow
			' Passing Me as the callback creates missing rows, while Nothing leaves empty slots
			' uncreated.
			Return CType(Me.GetItem(index, CType(If(create, Me, Nothing), ICreateItemCallback)), UltraGridRow)
		End Function

		Friend Function VisibleIndexOf(ByVal immediateChild As ISparseArrayMultiItem) As Integer
			Me.VerifyAgainstScrollVersion()
			Return Me.GetVisibleIndexOf(immediateChild)
		End Function

		Friend Function ScrollIndexOf(ByVal immediateChild As ISparseArrayMultiItem) As Integer
			Me.VerifyAgainstScrollVersion()
			Return Me.GetScrollIndexOf(immediateChild)
		End Function

		Friend Overloads Function GetItemAtVisibleIndex(ByVal visibleIndex As Integer) As UltraGridRow
			Me.VerifyAgainstScrollVersion()
			Return CType(Me.GetItemAtVisibleIndex(visibleIndex, Me), UltraGridRow)
		End Function

		Friend Overloads Function GetItemAtVisibleIndexOffset(ByVal startRow As UltraGridRow, ByVal offset As Integer) As UltraGridRow
			Me.VerifyAgainstScrollVersion()
			Return CType(Me.GetItemAtVisibleIndexOffset(startRow, offset, Me), UltraGridRow)
		End Function

		Friend Overloads Function GetItemAtScrollIndex(ByVal scrollIndex As Integer) As UltraGridRow
			Me.VerifyAgainstScrollVersion()
			Return CType(Me.GetItemAtScrollIndex(scrollIndex, Me), UltraGridRow)
		End Function

		Friend Overloads Sub NotifyItemScrollCountChanged(ByVal item As ISparseArrayMultiItem)
			MyBase.NotifyItemScrollCountChanged(item)
		End Sub

		Protected Overrides Sub OnScrollCountChanged()
			Me.ownerRowsCollection.DirtyParentRowScrollCount()
		End Sub

		Private Function CreateItem(ByVal array As Infragistics.Shared.SparseArray, ByVal relativeIndex As Integer) As Object Implements Infragistics.Shared.ICreateItemCallback.CreateItem
			Dim hasValue As Boolean
			Dim retRow As UltraGridRow = Me.ownerRowsCollection.UnSortedActualRows.GetItem(relativeIndex, True, True, hasValue)

			' InitializeRow fires only when the unsorted lookup sets hasValue and returns a row.
			If hasValue AndAlso Not retRow Is Nothing Then
				retRow.FireInitializeRow()
			End If

			Return retRow
		End Function

		Friend Overloads Function ToArray(ByVal create As Boolean) As UltraGridRow()
			If Not create Then
				Return CType(MyBase.ToArray(GetType(UltraGridRow)), UltraGridRow())
			End If

			' Filling every index with create set to True builds any missing rows. A Count of 0
			' gives an empty array.
			Dim retVal As UltraGridRow() = New UltraGridRow(Me.Count - 1) {}

			For i As Integer = 0 To Me.Count - 1
				retVal(i) = Me.GetItem(i, True)
			Next i

			Return retVal
		End Function

	End Class
End Namespace
