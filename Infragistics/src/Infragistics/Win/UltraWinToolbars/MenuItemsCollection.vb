' Keeps the menu items of one menu agent as a keyed collection that allows duplicate and empty
' keys. Items enter through Add and leave through Remove, RemoveAt or OnDispose. Add and Remove go
' through InternalAdd and InternalRemove, which attach or detach the collection's
' SubObjectPropChanged handler and raise a MenuItems property change. Changes inside an item come
' back through OnSubObjectPropChanged as MenuItems changes. GetNextMenuItem and
' GetPreviousMenuItem scan the list in either direction with optional filters and at most one
' wraparound.
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinToolbars

	Friend Class MenuItemsCollection
		Inherits Infragistics.Shared.KeyedSubObjectsCollectionBase

		Private _initialCapacity As Integer = 10
		Private _menuAgent As MenuAgentBase = Nothing

		#Region "Constructor"

		Friend Sub New(ByVal menuAgent As MenuAgentBase)
			Me._menuAgent = menuAgent
		End Sub

		#End Region ' Constructor

		#Region "Properties"

		' Needed to override the All property since it is a new property
		' and there is only one way to add items so this should not be used.
		'
		Public Overrides Property All() As Object()
			Get
				Return MyBase.All
			End Get
			Set(Value As Object())
				Throw New System.NotSupportedException
			End Set
		End Property

		Public Overrides ReadOnly Property AllowDuplicateKeys() As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property AllowEmptyKeys() As Boolean
			Get
				Return True
			End Get
		End Property

		Public Default Overloads ReadOnly Property Item(ByVal index As Integer) As MenuItemBase
			Get
				Return CType(MyBase.GetItem(index), MenuItemBase)
			End Get
		End Property

		Public Default Overloads ReadOnly Property Item(ByVal key As String) As MenuItemBase
			Get
				Return CType(MyBase.GetItem(key), MenuItemBase)
			End Get
		End Property

		Protected Overrides ReadOnly Property InitialCapacity() As Integer
			Get
				Return Me._initialCapacity
			End Get
		End Property

		Public Overrides ReadOnly Property IsReadOnly() As Boolean
			Get
				Return False
			End Get
		End Property

		Friend ReadOnly Property MenuAgent() As MenuAgentBase
			Get
				Return Me._menuAgent
			End Get
		End Property

		Friend ReadOnly Property ToolbarsManager() As UltraToolbarsManager
			Get
				' Reads through the agent given to the constructor, so a collection built with
				' Nothing throws a NullReferenceException here.
				Return Me._menuAgent.ToolbarsManager
			End Get
		End Property

		#End Region ' Properties

		#Region "Methods"


		Friend Function Add(ByVal menuItem As MenuItemBase) As Integer
			If menuItem Is Nothing Then
				' Nothing is rejected before InternalAdd, which would otherwise fail while
				' attaching the handler to it.
				Throw (New System.ArgumentException(SR.GetString("LE_V2_Exception_29")))
			End If

			Return Me.InternalAdd(menuItem)
		End Function ' Add ( MenuItem )


		Friend Overloads Sub Clear()
			Me.InternalClear()
			Me.NotifyPropChange(PropertyIds.MenuItems)
		End Sub


		Public Function GetEnumerator() As MenuItemEnumerator
			Return New MenuItemEnumerator(Me)
		End Function


		Friend Sub Remove(ByVal menuItem As MenuItemBase)
			If menuItem Is Nothing Then
				Throw (New System.ArgumentException(SR.GetString("LE_V2_Exception_30")))
			End If

			Me.InternalRemove(menuItem)
		End Sub ' Remove ( MenuItem )

		Friend Sub RemoveAt(ByVal index As Integer)
			' Valid indexes run from 0 to Count - 1; anything else throws before Item is read.
			If index >= Me.Count OrElse index < 0 Then
				Throw (New System.ArgumentException(SR.GetString("LE_V2_Exception_8")))
			End If

			Dim menuItem As MenuItemBase = Me.Item(index)

			If Not menuItem Is Nothing Then
				Me.InternalRemove(menuItem)
			End If
		End Sub

		#End Region ' Methods

		#Region "Overrides"

		Friend Function GetNextMenuItem(ByVal startAtMenuItem As MenuItemBase, ByVal selectableItemsOnly As Boolean, ByVal recentlyUsedItemsOnly As Boolean, ByVal wrapAround As Boolean) As MenuItemBase
			' With no start item the scan begins at the first item; otherwise it begins just after
			' the start item.
			Dim index As Integer = 0

			If Not startAtMenuItem Is Nothing Then
				index = Me.IndexOf(CType(startAtMenuItem, Infragistics.Shared.IKeyedSubObject)) + 1
			End If

			Dim i As Integer

			For i = index To Me.Count - 1
				' An item must pass both filters: Enabled and CanActivate when selectableItemsOnly
				' is set, and RecentlyUsed when recentlyUsedItemsOnly is set.
				If selectableItemsOnly = False OrElse (Me.Item(i).Enabled AndAlso Me.Item(i).CanActivate) Then
					If recentlyUsedItemsOnly = False OrElse Me.Item(i).RecentlyUsed Then
						Return Me.Item(i)
					End If
				End If
			Next i

			' Wraps only if the scan did not already begin at 0, and it passes False so it
			' recurses at most once. For example, with 5 items and the start item at index 3,
			' index 4 is tried first, then indexes 0 to 4, which includes the start item itself.
			If wrapAround AndAlso index > 0 Then
				Return Me.GetNextMenuItem(Nothing, selectableItemsOnly, recentlyUsedItemsOnly, False)
			Else
				Return Nothing
			End If
		End Function ' GetNextMenuItem ( MenuItem, Boolean, Boolean, Boolean ) As MenuItem

		Friend Function GetPreviousMenuItem(ByVal startAtMenuItem As MenuItemBase, ByVal selectableItemsOnly As Boolean, ByVal recentlyUsedItemsOnly As Boolean, ByVal wrapAround As Boolean) As MenuItemBase
			' With no start item the scan begins at the last item; otherwise it begins just before
			' the start item.
			Dim index As Integer = Me.Count - 1

			If Not startAtMenuItem Is Nothing Then
				index = Me.IndexOf(CType(startAtMenuItem, Infragistics.Shared.IKeyedSubObject)) - 1
			End If

			Dim i As Integer

			For i = index To 0 Step -1
				If selectableItemsOnly = False OrElse (Me.Item(i).Enabled AndAlso Me.Item(i).CanActivate) Then
					If recentlyUsedItemsOnly = False OrElse Me.Item(i).RecentlyUsed Then
						Return Me.Item(i)
					End If
				End If
			Next i

			' Wraps only if the scan did not already begin at the last index, and then rescans
			' once from the end.
			If wrapAround AndAlso index < Me.Count - 1 Then
				Return Me.GetPreviousMenuItem(Nothing, selectableItemsOnly, recentlyUsedItemsOnly, False)
			Else
				Return Nothing
			End If
		End Function ' GetPreviousMenuItem ( MenuItem, Boolean, Boolean, Boolean ) As MenuItem

		#End Region ' Overrides

		Friend Overloads Function InternalAdd(ByVal menuItem As MenuItemBase) As Integer

			' The handler is attached before the base add, so later property changes on the item
			' reach OnSubObjectPropChanged.
			AddHandler menuItem.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			Dim retVal As Integer = MyBase.InternalAdd(menuItem)

			Me.NotifyPropChange(PropertyIds.MenuItems)

			Return retVal

		End Function

		''' <summary>
		''' Helper method that removes an item from the collection without firing the list changed event.
		''' </summary>
		Friend Overloads Sub InternalRemove(ByVal menuItem As MenuItemBase)
			' Nothing is ignored here, while Remove throws for it.
			If menuItem Is Nothing Then
				Return
			End If

			MyBase.InternalRemove(CType(menuItem, Infragistics.Shared.IKeyedSubObject))

			' Detaching the handler stops a removed item from still raising MenuItems changes on
			' this collection.
			RemoveHandler menuItem.SubObjectPropChanged, Me.SubObjectPropChangeHandler

			Me.NotifyPropChange(PropertyIds.MenuItems)
		End Sub

		Protected Overrides Sub OnDispose()
			Dim menuItem As MenuItemBase

			' Each item is detached and then disposed before the clear; this InternalClear raises
			' no MenuItems notification, unlike Clear.
			For Each menuItem In Me
				RemoveHandler menuItem.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				menuItem.Dispose()
			Next menuItem

			Me.InternalClear()
		End Sub


		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
			' Wraps the item's change under the MenuItems id, so listeners get the original change
			' nested inside it.
			Me.NotifyPropChange(PropertyIds.MenuItems, propChange)
		End Sub

		#Region "MenuEnumerator Class"

		Public Class MenuItemEnumerator
			Inherits DisposableObjectEnumeratorBase


			Public Sub New(ByVal menuItems As MenuItemsCollection)
				MyBase.New(menuItems)
			End Sub

			Public ReadOnly Property Current() As MenuItemBase
				Get
					' Casts the base enumerator's Current, so callers get a MenuItemBase without
					' casting it themselves.
					Return CType(CType(Me, IEnumerator).Current, MenuItemBase)
				End Get
			End Property

		End Class

		#End Region ' MenuEnumerator Class

	End Class ' MenuItemsCollection

End Namespace
