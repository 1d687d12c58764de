Imports System.ComponentModel

Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule

	''' <summary>
	''' A lazily rebuilt snapshot of the visible owners in the calendar info's Owners collection,
	''' kept in that collection's order. Every read path syncs first.
	''' </summary>
	Public Class VisibleOwnersCollection
		Inherits Infragistics.Shared.KeyedSubObjectsCollectionBase

		Private calendarInfo As UltraCalendarInfo
		Private ownersPositionVersion As Integer
		Private ownersVisibilityVersion As Integer
		Private m_version As Integer

		' Constructor takes in the parent calendarInfo.
		Friend Sub New(ByVal calendarInfo As UltraCalendarInfo)
			Me.calendarInfo = calendarInfo
		End Sub

		Public Overrides ReadOnly Property AllowEmptyKeys() As Boolean
			Get
				Return False
			End Get
		End Property

		' return the count.
		Public Overrides ReadOnly Property Count() As Integer
			Get
				' Synchronize the dates data with the our own data.
				'
				Me.SyncWithOwnersCollection()
				Return MyBase.Count
			End Get
		End Property

		Public Overrides Function GetItem(ByVal index As Integer) As Object
			Me.SyncWithOwnersCollection()
			Return MyBase.GetItem(index)
		End Function
		Protected Overrides Function GetItem(ByVal key As String) As Infragistics.Shared.IKeyedSubObject
			Me.SyncWithOwnersCollection()
			Return MyBase.GetItem(key)
		End Function

		Protected Overrides ReadOnly Property InitialCapacity() As Integer
			Get
				Return 20
			End Get
		End Property

		' collections read only property. 
		Public Overrides ReadOnly Property IsReadOnly() As Boolean
			Get
				Return True
			End Get
		End Property

		' Indexer.
		Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As Owner
			Get
				Return TryCast(Me.GetItem(index), Owner)
			End Get
		End Property
		Default Public Shadows ReadOnly Property Item(ByVal key As String) As Owner
			Get
				Return TryCast(Me.GetItem(key), Owner)
			End Get
		End Property

		Friend ReadOnly Property Version() As Integer
			Get
				Me.SyncWithOwnersCollection()
				Return Me.m_version
			End Get
		End Property


		' Enumerator
		'
		Public Shadows Function GetEnumerator() As OwnersCollection.OwnerEnumerator
			Me.SyncWithOwnersCollection()
			Return New OwnersCollection.OwnerEnumerator(Me)
		End Function

		' If we watch for initialize row event to populate the collection, process will be tedious. We have to
		' expand a given row first and the populate its collections before we can use this collection. One way
		' around that is to watch for changes in the calendarInfo's owners collection. But we still have to
		' handle all the cases where owner can be made visible or a row is expanded or collapsed. So this solution
		' will not work.
		' Instead we are gonna populate the collection lazily. We will keep a version number to determine when 
		' the collection is dirty. This version number is gonna evolve from the version number of the owner's
		' collection which is gonna increment every time the calendatInfo is dirtied. This dirtying takes into
		' account any changes to the rows, groups, cells, entities etc... Right before we do anything on this
		' collection we will check the version number of the owner's collection and if it differs from ours,
		' then we will repopulate the collection. To optimize local repopulation, we will also keep a local
		' version number that will get incremented every time we repopulate the collection. This version
		' number is gonna be used by the primary collection of rowSizingAreas etc... to determine if they have
		' to resync with this collection.
		'

		Friend Sub SyncWithOwnersCollection()
			Dim owners As OwnersCollection = Me.calendarInfo.Owners

			' If the versions are the same then there is no need to reprocess.
			'
			If Me.ownersPositionVersion = owners.VersionOwnerPositions AndAlso Me.ownersVisibilityVersion = owners.VersionOwnerVisibility Then
				' Same version numbers. Nothing to do.
				Return
			End If

			' Store the new version number.
			'
			Me.ownersPositionVersion = owners.VersionOwnerPositions
			' The versions are stored before the rebuild, so a read that re-enters during the
			' rebuild returns at once instead of starting another rebuild.
			Me.ownersVisibilityVersion = owners.VersionOwnerVisibility

			' Bumped once per rebuild. Consumers comparing Version see a change whenever the list
			' was rebuilt, even if its contents came out the same.
			Me.m_version += 1

			' Repopulate the collection. Get all the owners visible.
			'
			Dim ownersList As ArrayList = New ArrayList(MyBase.Count)
			For Each ownerItem As Owner In owners
				If ownerItem.Visible Then
					ownersList.Add(ownerItem)
				End If
			Next

			' Empty our list and add the new list to it.
			'
			Me.List.Clear()
			Me.List.AddRange(ownersList)
		End Sub

	End Class ' VisibleOwnersCollection


End Namespace
