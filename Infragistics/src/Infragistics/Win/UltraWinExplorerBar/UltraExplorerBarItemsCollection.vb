Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win


Namespace Infragistics.Win.UltraWinExplorerBar
    ''' <summary>
    ''' <see cref="UltraExplorerBarItem"></see> collection.
    ''' </summary>
    <Serializable()> _
    Public Class UltraExplorerBarItemsCollection
        Inherits Infragistics.Shared.KeyedSubObjectsCollectionBase
        Implements IList, ICollection, IEnumerable, ISerializable, IComparer

#Region "Private Vars"
        ' private instance vars...
        Private m_group As UltraExplorerBarGroup = Nothing
        ''' <summary>
        ''' This is the floor for InitialCapacity. Deserialization can only raise it.
        ''' </summary>
        Private m_initialCapacity As Integer = 10

        ' instance vars for sorting...
        Private sortGroupSettingVersion As Integer = 0
        Private sortControlSettingVersion As Integer = 0
        Private sortItemsVersion As Integer = 0
        Private itemsVersion As Integer = 0
        Private sortCollectionVersion As Integer = 0
        Private collectionVersion As Integer = 0
#End Region ' Private Vars

#Region "Constructor"

        ''' <summary>
		''' Constructor.
		''' </summary>
		''' <param name="group">The group to which this collection belongs.</param>
		Public Sub New(ByVal group As UltraExplorerBarGroup)
			Me.m_group = group
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            Dim entry As SerializationEntry

            For Each entry In info
                ' Items are added straight to List in entry order, bypassing AddHelper. No events
                ' fire and no change handler is attached; Initialize attaches the handlers.
                If entry.ObjectType Is GetType(UltraExplorerBarItem) OrElse entry.ObjectType.IsSubclassOf(GetType(UltraExplorerBarItem)) Then
                    Dim eb As UltraExplorerBarItem = DirectCast(Utils.DeserializeProperty(entry, GetType(UltraExplorerBarItem), Nothing), UltraExplorerBarItem)

                    If eb IsNot Nothing Then
                        List.Add(eb)
                    End If
                Else

                    Select Case entry.Name
                        Case "Count"
                            ' Math.Max never lowers the default. A saved Count of 3 keeps a
                            ' capacity of 10, while 25 raises it to 25.
                            m_initialCapacity = Math.Max(m_initialCapacity, DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), m_initialCapacity), Integer))
                        Case Me.TagSerializationName
                            DeserializeTag(entry)
                    End Select

                End If
            Next

        End Sub

        Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            ' Save the Count property first so we can use it during deserialization as the initial capacity.
            Utils.SerializeProperty(info, "Count", Count)

            ' Now, enumerate all items in the collection.
            Dim n As Integer
            For n = 0 To Count - 1 Step 1
                ' Me(n) goes through Item(index), which sorts first. When sorting is on, items are
                ' therefore saved in sorted order under the names "0", "1", and so on.
                Utils.SerializeProperty(info, n.ToString(), Me(n))
            Next

            ' Also, give the derived classes a chance to serialize.
            Me.SerializeTag(info)
            ' Derived classes write their data last, after the count, the items and the tag.
            Me.GetObjectData(info, context)
        End Sub

#End Region 'Constructor


#Region "Base Class Overrides"

		#Region "InitialCapacity"

		''' <summary>
		''' The initial capacity of the collection. This is exposed only so that if you are using the designer and
		''' serializing a collection we will initialize the collection to the correct capacity first so when objects
		''' are deserialized and such things as indexes are calculated, the index of values can be corrected if necessary.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Protected Overrides ReadOnly Property InitialCapacity As Integer
            Get
                Return Me.m_initialCapacity
            End Get
		End Property

		#End Region

		#Region "AllowDuplicateKeys"

		''' <summary>
		''' Property of the UltraExplorerBarItemsCollection object. This property is used to indicate whether or not the object
		''' allows duplicate keys within a collection.
		''' </summary>
		Public Overrides ReadOnly Property AllowDuplicateKeys() As Boolean
			Get
				Return True
			End Get
		End Property

		#End Region

		#Region "AllowEmptyKeys"

		''' <summary>
		''' Property of the UltraExplorerBarItemsCollection object. This property is used to indicate whether or not the object
		''' allows empty keys (Empty and Nothing) within a collection.
		''' </summary>
		Public Overrides ReadOnly Property AllowEmptyKeys() As Boolean
			Get
				Return True
			End Get
		End Property

		#End Region
#End Region ' Base Class Overrides

#Region "Interface"

		#Region "ExplorerBar"

		''' <summary>
		''' Returns the control to which this collection belongs.
		''' </summary>
		Public ReadOnly Property ExplorerBar() As UltraExplorerBar
			Get
				If Me.m_group Is Nothing Then
					Return Nothing
				End If

				Return Me.m_group.ExplorerBar
			End Get
		End Property

		#End Region

		#Region "Group"
		''' <summary>
		''' Returns a reference to the group of which this collection belongs.
		''' </summary>
		Public ReadOnly Property Group() As UltraExplorerBarGroup
			Get
				Return Me.m_group
			End Get
        End Property
#End Region

#Region "Item(index)"
        ''' <summary>
        ''' Indexed Property of the UltraExplorerBarItemsCollection object. This property can be used to return the
        ''' UltraExplorerBarItem object stored in UltraExplorerBarItemsCollection collection at the specified index.
        ''' </summary>
        ''' <param name="index">integer index in UltraExplorerBarItemsCollection.</param>
        ''' <returns>UltraExplorerBarItem instance.</returns>
        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraExplorerBarItem
            Get
                ' Every indexed read may re-sort first, so an index is a position in sorted order.
                ' An item's index can change after a text edit or a sort-setting change.
                Me.Sort()
                Return TryCast(Me.GetItem(index), UltraExplorerBarItem)
            End Get
        End Property
#End Region ' Item(index)

#Region "Item(key)"

        ''' <summary>
        ''' Indexed Property of the UltraExplorerBarItemsCollection object. This property can be used to return the
        ''' UltraExplorerBarItem object stored in UltraExplorerBarItemsCollection collection at the specified key.
        ''' </summary>
        ''' <param name="key">string index in UltraExplorerBarItemsCollection.</param>
        ''' <returns>UltraExplorerBarItem instance.</returns>
        Default Public ReadOnly Property Item(ByVal key As String) As UltraExplorerBarItem
            Get
                Me.Sort()
                ' Sorting before a key lookup keeps the lookup consistent with indexed access.
                Return TryCast(Me.GetItem(key), UltraExplorerBarItem)
            End Get
        End Property

#End Region ' Item(key)

#Region "ISerializable Members"
        Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' do nothing...
        End Sub

#End Region

#End Region ' Interface

		#Region "IsReadOnly"

		''' <summary>
		''' Boolean that determines whether the ReadOnly access is allowed.
		''' </summary>
		Public Overrides ReadOnly Property IsReadOnly() As Boolean
			Get
				Return False
			End Get
		End Property

		#End Region

#Region "Methods"

		#Region "Add()"

		''' <summary>
		''' Method of the UltraExplorerBarItemsCollection object. This method allows you to add <see cref="UltraExplorerBarItem"></see> 
		''' object to the UltraExplorerBarItemsCollection after the last item (row) in the collection.
		''' </summary>
		''' <returns>Newly created UltraExplorerBarItem object.</returns>
		Public Function Add() As UltraExplorerBarItem
			' An empty key is accepted because AllowEmptyKeys and AllowDuplicateKeys are True, so
			' this can be called repeatedly.
			Return Me.Add(String.Empty)
		End Function

        ''' <summary>
        ''' Method of the UltraExplorerBarItemsCollection object. This method allows you to add <see cref="UltraExplorerBarItem"></see> 
        ''' object to the UltraExplorerBarItemsCollection after the last item (row) in the collection.
        ''' </summary>
        ''' <param name="item">UltraExplorerBarItem instance to add to the collection.</param>
        ''' <returns>Key index value.</returns>
        Public Function Add(ByVal item As UltraExplorerBarItem) As Integer
            If item Is Nothing Then
                ' Rejected before AddHelper, which reads properties of the item.
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_14"))
            End If

            Return Me.AddHelper(item)
        End Function

		''' <summary>
		''' Method of the UltraExplorerBarItemsCollection object. This method allows you to add <see cref="UltraExplorerBarItem"></see>
		''' object to the UltraExplorerBarItemsCollection after the last item (row) in the collection.
		''' </summary>
		''' <param name="key">Unique key to assign to the item.</param>
		''' <returns>Newly created UltraExplorerBarItem object.</returns>
		Public Function Add(ByVal key As String) As UltraExplorerBarItem
			Dim newItem As UltraExplorerBarItem = New UltraExplorerBarItem(key)
			' AddHelper returns -1 when ItemAdding is canceled. In that case Nothing is returned
			' and the new item is not kept.
			Dim index As Integer = Me.AddHelper(newItem)

			' Make sure the index is not -1 before we do anything with it
			If (index > -1) Then
				Return newItem
			End If

			Return Nothing
		End Function


		''' <summary>
		''' Method of the UltraExplorerBarItemsCollection object. This method allows you to add <see cref="UltraExplorerBarItem"></see>
		''' object to the UltraExplorerBarItemsCollection after the last item (row) in the collection.
		''' </summary>
		''' <param name="key">Unique key to assign to the item.</param>
		''' <param name="text">Text to assign to the item.</param>
		''' <returns>Newly created UltraExplorerBarItem object.</returns>
		Public Function Add(ByVal key As String, ByVal text As String) As UltraExplorerBarItem
			Dim newItem As UltraExplorerBarItem = New UltraExplorerBarItem(key)
            newItem.Text = text
			Dim index As Integer = Me.AddHelper(newItem)

			' Make sure the index is not -1 before we do anything with it
			If (index > -1) Then
				Return newItem
			End If

			Return Nothing
		End Function

		#End Region


		#Region "AddRange"
		''' <summary>
		''' Adds a range of UltraExplorerBarItem objects 
		''' </summary>
		Public Sub AddRange(ByVal items As UltraExplorerBarItem())
			Try
				' Visible-group verification is suspended for the whole batch. The Finally block
				' restores it and verifies once, even if an add throws.
				If Not Me.ExplorerBar Is Nothing Then
					Me.ExplorerBar.VisibleGroupsManager.SuspendVisibleGroupVerification = True
				End If

				Dim item As UltraExplorerBarItem
				For Each item In items
					' Null entries are skipped silently, whereas Add(item) throws on Nothing.
					If Not item Is Nothing Then
						Me.AddHelper(item)
                    End If
                Next item
            Finally
				If Not Me.ExplorerBar Is Nothing Then
					Me.ExplorerBar.VisibleGroupsManager.SuspendVisibleGroupVerification = False
					' Both flags are marked dirty before VerifyVisibleGroups so it recomputes
					' instead of reusing stale results.
					Me.ExplorerBar.VisibleGroupsManager.VisibleGroupsDirty = True
					Me.ExplorerBar.ActivateableGroupsAndItemsDirty = True
					Me.ExplorerBar.VisibleGroupsManager.VerifyVisibleGroups()
				End If
			End Try

		End Sub
		#End Region


		#Region "Clear"

		''' <summary>
		''' Method of the UltraExplorerBarItemsCollection object. This method is used to remove all items (rows) 
		''' from the collection.
		''' </summary>
		Public Sub Clear()
			Dim item As UltraExplorerBarItem
			For Each item In Me
				' Handlers are detached while the items are still enumerable, before InternalClear
				' empties the list. Clear fires no ItemRemoving or ItemRemoved events and cannot
				' be canceled.
				RemoveHandler item.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			Next
			Me.InternalClear()
			Me.NotifyPropChange(PropertyIds.Items)
		End Sub

		#End Region

		#Region "GetEnumerator"

		''' <summary>
		''' <para>Get the enumerator object to enumerate through the items collection in the sorted order.</para>
		''' <para>This function allows you to use foreach, for instance:</para>
		''' <para>foreach( UltraExplorerBarItem row in group.Items ){ MessageBox.Show( row.Text ); }</para>
		''' </summary>
		''' <returns>Custom enumerator that returns ExplorerBarItem objects.</returns>
        Public Overloads Function GetEnumerator() As UltraExplorerBarItemEnumerator
			' Sorting happens before the enumerator is built, so enumeration follows the current
			' sort order.
			Me.Sort()
			Return New UltraExplorerBarItemEnumerator(Me)
		End Function

		#End Region

		#Region "Insert"

		''' <summary>
		''' Method of the UltraExplorerBarItemsCollection object. This method allows you to create a new 
		''' ExplorerBarItem object and insert it into the UltraExplorerBarItemsCollection at the given index.
		''' </summary>
		''' <param name="index">Index at which the item is inserted.</param>
		''' <returns>Newly created UltraExplorerBarItem object.</returns>
		 Public Function Insert( ByVal index As Integer ) As UltraExplorerBarItem
			Dim newItem As UltraExplorerBarItem = New UltraExplorerBarItem()
			index = Me.InsertHelper(newItem, index)

			' Make sure the index is not -1 before we do anything with it
			If (index > -1) Then
				Return newItem
			End If

			Return Nothing
		End Function

		''' <summary>
		''' Method of the UltraExplorerBarItemsCollection object. This method allows you to create a new 
		''' ExplorerBarItem object and insert it into the UltraExplorerBarItemsCollection at the given index.
		''' </summary>
		''' <param name="index">Index at which the item is inserted.</param>
		''' <param name="key">Unique key to assign to the item.</param>
		''' <returns>Newly created UltraExplorerBarItem object.</returns>
		 Public Function Insert(ByVal index As Integer, ByVal key As String) As UltraExplorerBarItem
			Dim newItem As UltraExplorerBarItem = New UltraExplorerBarItem(key)
			index = Me.InsertHelper(newItem, index)

			' Make sure the index is not -1 before we do anything with it
			If (index > -1) Then
				Return newItem
			End If

			Return Nothing
		End Function


		''' <summary>
		''' Method of the UltraExplorerBarItemsCollection object. This method allows you to create a new 
		''' ExplorerBarItem object and insert it into the UltraExplorerBarItemsCollection at the given index.
		''' </summary>
		''' <param name="index">Index at which the item is inserted.</param>
		''' <param name="key">Unique key to assign to the item.</param>
		''' <param name="text">Text to assign to the item.</param>
		''' <returns>Newly created UltraExplorerBarItem object.</returns>
		 Public Function Insert(ByVal index As Integer, ByVal key As String, ByVal text As String) As UltraExplorerBarItem
			Dim newItem As UltraExplorerBarItem = New UltraExplorerBarItem(key)
			newItem.Text = text
			index = Me.InsertHelper(newItem, index)

			' Make sure the index is not -1 before we do anything with it
			If (index > -1) Then
				Return newItem
			End If

			Return Nothing
		End Function

		Public Sub Insert(ByVal index As Integer, ByVal item As UltraExplorerBarItem)
			If item Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_15"))
			End If

			Me.InsertHelper(item, index)
		End Sub

		#End Region

		#Region "Remove(item)"

		''' <summary>
		''' Method of the UltraExplorerBarItemsCollection object. This method allows you to remove a <see cref="UltraExplorerBarItem"></see> 
		''' object in the UltraExplorerBarItemsCollection out of the collection.
		''' </summary>
		''' <param name="item">The item to be removed from the collection.</param>
		Public Sub Remove(ByVal item As UltraExplorerBarItem)

			If item Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_16"))
			End If

			Me.RemoveHelper(item)
		End Sub

		#End Region

		#Region "Remove(index)"

		''' <summary>
		''' Method of the UltraExplorerBarItemsCollection object. This method allows you to remove a <see cref="UltraExplorerBarItem"></see> object
		''' in the UltraExplorerBarItemsCollection at a specified index out of the collection.
		''' </summary>
		''' <param name="index">Index of the item to be removed.</param>
		 Public Sub RemoveAt(ByVal index As Integer)
			If (index < 0) OrElse (index > Me.Count - 1) Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_17"))
			End If

			' Get the item to be removed
			Dim item As UltraExplorerBarItem = TryCast(Me.GetItem(index), UltraExplorerBarItem)

			If item Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_18"))
			End If


			Me.RemoveHelper(item)

		End Sub

		#End Region

#End Region ' Methods

#Region "Internal"

#Region "AddHelper"

		''' <summary>
		''' Steps run in this order: ItemAdding (cancelable), uncheck a conflicting item, store,
		''' ItemAdded, attach the change handler, bump the version, notify. A repositioned item
		''' skips both events but still goes through every other step.
		''' </summary>
		Friend Function AddHelper(ByVal item As UltraExplorerBarItem) As Integer
			' prepare event args
			Dim eventArgs As CancelableItemEventArgs = New CancelableItemEventArgs(item, False)

			' fire notification event only if this is not a reposition operation.
			' when we are repositioning, the container control shouldn't care about
			' add and remove events.
			If Not Me.ExplorerBar Is Nothing AndAlso Not item Is Nothing AndAlso Not item.IsBeingRepositioned Then
                Me.ExplorerBar.FireEvent(UltraExplorerBarEventIds.ItemAdding, eventArgs)
			End If

			' A handler that sets Cancel leaves the collection untouched, and -1 is returned.
			If Not eventArgs.Cancel Then

                Dim itemToUncheck As UltraExplorerBarItem

                ' A checked incoming item may force the item chosen by GetItemToUncheck for this
                ' group to be unchecked before the new item joins.
                If item.Checked AndAlso _
                    item.Group IsNot Nothing AndAlso _
                    item.ExplorerBar IsNot Nothing Then

                    itemToUncheck = item.ExplorerBar.GetItemToUncheck(Me.Group)
                    If itemToUncheck IsNot Nothing Then
                        item.ExplorerBar.CheckItem(itemToUncheck, False, False)
                    End If
                End If

				' This is the append position in storage. Once sorting runs, the item may sit at a
				' different index.
				Dim index As Integer = Me.InternalAdd(item)

				If Not Me.ExplorerBar Is Nothing AndAlso Not item Is Nothing AndAlso Not item.IsBeingRepositioned Then
                    Me.ExplorerBar.FireEvent(UltraExplorerBarEventIds.ItemAdded, New ItemEventArgs(item))
                End If

				' Without this subscription, text changes would not reach OnSubObjectPropChanged
				' and the sort would not be marked stale.
				AddHandler item.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                ' Any change to collectionVersion makes the next Sort call re-sort.
                Me.collectionVersion += 1

                Me.NotifyPropChange(PropertyIds.Items)

                Return index
			End If

			Return -1
		End Function

		#End Region ' AddHelper

        ''' <summary>
        ''' Internal method called by the UltraExplorerBarItemOrderer helper class changes the index of a child items collection.
        ''' </summary>
        ''' <param name="item"></param>
		''' <param name="newIndex"></param>
		Friend Sub ChangeIndexOf(ByVal item As UltraExplorerBarItem, ByVal newIndex As Integer)
			' The move is a remove followed by an insert, so newIndex counts positions after the
			' removal. Moving A from 0 to 2 in [A,B,C,D] gives [B,C,A,D]. No add or remove events
			' fire.
			Dim currentIndex As Integer = Me.IndexOf(item)

			If item Is Nothing OrElse currentIndex = -1 Then
				Throw New ArgumentException("Can't reposition item - item not in collection!")
			End If

			If newIndex < 0 Then
				Throw New ArgumentException("Can't reposition item - invalid index specified")
			End If

			' With a single item there is nothing to move, and no notification is sent.
			If Me.Count = 1 Then
				Return
			End If

			If newIndex >= Me.Count Then
				Throw New ArgumentException("Can't reposition item - invalid index specified")
			End If

			' don't bother doing anything if the specified index is the same
			' as our current index.
			If currentIndex <> newIndex Then
				Me.InternalRemoveAt(currentIndex)
				Me.InternalInsert(newIndex, item)
			End If

			' A notification is sent even when the index did not change.
			Me.NotifyPropChange(PropertyIds.Items)
		End Sub

		#Region "Initialize"

		''' <summary>
		''' Re-initializes this collection and underlying objects.
		''' </summary>
		''' <param name="group">UltraExplorerBarGroup object.</param>
		Friend Sub Initialize(ByVal group As UltraExplorerBarGroup)
			Me.m_group = group

			' This re-links each item to this collection and subscribes to its changes.
			' Deserialized items have no handler until this runs.
			For Each item As UltraExplorerBarItem In Me
                item.Initialize(Me)
                AddHandler item.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Next
        End Sub

#End Region ' Initialize
        ''' <summary>
        ''' Internal call used by Insert()
        ''' </summary>
        ''' <param name="item">UltraExplorerBarItem instance.</param>
        ''' <param name="index">integer index value where to insert.</param>
        ''' <returns>Position in the collection.</returns>
        Friend Function InsertHelper(ByVal item As UltraExplorerBarItem, ByVal index As Integer) As Integer
            ' prepare event args
            Dim eventArgs As CancelableItemEventArgs = New CancelableItemEventArgs(item, False)

            ' fire notification event only if this is not a reposition operation.
            ' when we are repositioning, the container control shouldn't care about
            ' add and remove events.
            If Not Me.ExplorerBar Is Nothing AndAlso Not item Is Nothing AndAlso Not item.IsBeingRepositioned Then
                Me.ExplorerBar.FireEvent(UltraExplorerBarEventIds.ItemAdding, eventArgs)
            End If

            If Not eventArgs.Cancel Then
                If item.Checked AndAlso _
                   item.Group IsNot Nothing AndAlso _
                   item.ExplorerBar IsNot Nothing Then

                    Dim itemToUncheck As UltraExplorerBarItem = item.ExplorerBar.GetItemToUncheck(Me.Group)
                    If itemToUncheck IsNot Nothing Then
                        item.ExplorerBar.CheckItem(itemToUncheck, False, False)
                    End If
                End If

                Me.InternalInsert(index, item)

                If Not Me.ExplorerBar Is Nothing AndAlso Not item Is Nothing AndAlso Not item.IsBeingRepositioned Then
                    Me.ExplorerBar.FireEvent(UltraExplorerBarEventIds.ItemAdded, New ItemEventArgs(item))
                End If

                AddHandler item.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                Me.collectionVersion += 1

                Me.NotifyPropChange(PropertyIds.Items)
                Return index
            End If
            Return -1
        End Function

#Region "RemoveHelper"

        Friend Sub RemoveHelper(ByVal item As UltraExplorerBarItem)
            ' prepare event args
            Dim eventArgs As CancelableItemEventArgs = New CancelableItemEventArgs(item, False)

            ' fire notification event only if this is not a reposition operation.
            ' when we are repositioning, the container control shouldn't care about
            ' add and remove events.
            If Not Me.ExplorerBar Is Nothing AndAlso Not item Is Nothing AndAlso Not item.IsBeingRepositioned Then
                ' Only the Removing event can cancel. Repositioned items skip both Removing and
                ' Removed.
                Me.ExplorerBar.FireEvent(UltraExplorerBarEventIds.ItemRemoving, eventArgs)
            End If

            If Not eventArgs.Cancel Then
                ' The active item is deactivated before it is removed, except during an item drag.
                If Not Me.ExplorerBar Is Nothing AndAlso Not Me.ExplorerBar.IsItemDragging AndAlso item.Active Then
                    item.Active = False
                End If

                Me.InternalRemove(item)

                If Not Me.ExplorerBar Is Nothing AndAlso Not item Is Nothing AndAlso Not item.IsBeingRepositioned Then
                    Me.ExplorerBar.FireEvent(UltraExplorerBarEventIds.ItemRemoved, New ItemEventArgs(item))
                End If

                ' The handler is detached so a removed item's later changes no longer reach this
                ' collection.
                RemoveHandler item.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                Me.collectionVersion += 1

                Me.NotifyPropChange(PropertyIds.Items)

            End If
        End Sub

#End Region ' RemoveHelper

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
            ' flag the items for re-sorting when an item's text changes
            If Not propChangeInfo.FindPropId(PropertyIds.Text) Is Nothing Then
                ' The bump makes sortItemsVersion differ from itemsVersion, so the next Sort
                ' re-sorts. Sort then sets them equal again.
                Me.sortItemsVersion += 1
            End If

            Me.NotifyPropChange(PropertyIds.Items, propChangeInfo)
        End Sub

#End Region ' Internal

#Region "Private"

#Region "Sort"

        ''' <summary>
        ''' Sorting is lazy and in place. It runs only when the contents, an item's text, or the
        ''' group or control sort setting changed since the last sort.
        ''' </summary>
        Private Sub Sort()
            ' Don't sort if we don't have a control.
            ' 
            If Me.ExplorerBar Is Nothing Then
                Return
            End If

            ' With ItemSort None the stored order is left as it is.
            If Me.Group.SettingsResolved.ItemSort = ItemSortType.None Then
                Return
            End If

            ' An empty collection is never sorted, and its recorded versions stay unchanged.
            If Me.Count > 0 Then
                If Me.sortCollectionVersion <> Me.collectionVersion OrElse _
                   Me.sortItemsVersion <> Me.itemsVersion OrElse _
                   Me.sortGroupSettingVersion <> Me.Group.ItemSortVersion OrElse _
                   Me.sortControlSettingVersion <> Me.ExplorerBar.ItemSortVersion Then

                    ' List.Sort uses this collection's own Compare below.
                    Me.List.Sort(Me)
                    ' The group is notified before the new versions are recorded.
                    Me.Group.OnItemsCollectionSorted()
                    sortCollectionVersion = collectionVersion
                    sortItemsVersion = itemsVersion
                    sortGroupSettingVersion = Me.Group.ItemSortVersion
                    sortControlSettingVersion = Me.ExplorerBar.ItemSortVersion
                End If
            End If
        End Sub

#End Region ' Sort

#End Region ' Private

#Region "IList Members"

        Private Function Add(ByVal value As Object) As Integer Implements IList.Add
            If value Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_14"))
            End If

            Dim itemAdd As UltraExplorerBarItem = TryCast(value, UltraExplorerBarItem)

            If itemAdd Is Nothing Then
                Throw New ArgumentException(SR.GetString("LER_Exception_4", New Object() {value.GetType().Name}))
            End If

            Return Me.Add(itemAdd)
        End Function

        Private Sub Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
            If value Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_19"))
            End If

            Dim itemInsert As UltraExplorerBarItem = TryCast(value, UltraExplorerBarItem)

            If itemInsert Is Nothing Then
                Throw New ArgumentException(SR.GetString("LER_Exception_5", New Object() {value.GetType().Name}))
            End If

            Me.InsertHelper(itemInsert, index)
        End Sub

        Private ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize
            Get
                Return False
            End Get
        End Property

        Private Sub Remove(ByVal value As Object) Implements IList.Remove
            If value Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_16"))
            End If

            Dim itemRemove As UltraExplorerBarItem = TryCast(value, UltraExplorerBarItem)

            If itemRemove Is Nothing Then
                Throw New ArgumentException(SR.GetString("LER_Exception_6", New Object() {value.GetType().Name}))
            End If

            Me.Remove(itemRemove)
        End Sub


        ''' <summary>
        ''' Unlike Item(index), this getter does not call Sort first; it reads the stored order left
        ''' by the last sort.
        ''' </summary>
        Private Property Item1(ByVal index As Integer) As Object Implements IList.Item
            Get
                Return Me.GetItem(index)
            End Get
            Set(ByVal Value As Object)
                ' do not implement this method!
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_20"))
            End Set
        End Property

#End Region

#Region "IComparer Members"
        Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim c As Integer = 0

            ' A custom ItemSortComparer takes precedence and receives the raw objects.
            Dim ibc As IComparer = Me.Group.SettingsResolved.ItemSortComparer

            If Not ibc Is Nothing Then
                c = ibc.Compare(x, y)
            Else
                Dim X1 As UltraExplorerBarItem = TryCast(x, UltraExplorerBarItem)
                Dim Y1 As UltraExplorerBarItem = TryCast(y, UltraExplorerBarItem)

                ' This is a case-sensitive comparison of Text using the current culture.
                c = String.Compare(X1.Text, Y1.Text, False, System.Globalization.CultureInfo.CurrentCulture)
            End If

            ' if its descending, reverse the comparison
            '
            If Me.Group.SettingsResolved.ItemSort = ItemSortType.Descending Then
                ' Descending negates either comparer's result. "Apple" versus "Banana" is negative
                ' ascending and becomes positive, so "Banana" comes first.
                Return -c
            End If

            Return c
        End Function

#End Region

#Region "UltraExplorerBarItemEnumerator Class"

		''' <summary>
		''' <p class="body">A custom <see cref="Infragistics.Shared.DisposableObjectEnumeratorBase"/> derived type 
		''' that returns ExplorerBar objects from a ExplorerBarGroupsCollection container in the sort order.</p>
		''' </summary>
		Public Class UltraExplorerBarItemEnumerator
			 Inherits DisposableObjectEnumeratorBase
			' Constructor

			''' <summary>
			''' Constructor
			''' </summary>
			''' <param name="items">A ExplorerBarItemsCollection container to enumerate.</param>
			Public Sub New(ByVal items As UltraExplorerBarItemsCollection)
				MyBase.New(items)
			End Sub

            ' Methods

            ''' <summary>
            ''' Returns the current <b>UltraExplorerBarItem</b> in the enumeration.
            ''' </summary>
            Public Shadows ReadOnly Property Current() As UltraExplorerBarItem
                Get
                    ' This is a typed view of the base enumerator's Current.
                    Return DirectCast(CType(Me, IEnumerator).Current, UltraExplorerBarItem)
                End Get
            End Property

		End Class

#End Region
	End Class 'UltraExplorerBarItemsCollection
End Namespace
