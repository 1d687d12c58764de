Imports System
Imports System.ComponentModel
Imports System.Drawing.Design
Imports Infragistics.Shared
Imports System.Runtime.Serialization
Imports Infragistics.Win.UltraWinTree.Design
Imports Infragistics.Shared.Serialization
Namespace Infragistics.Win.UltraWinTree

	''' <summary>
	''' A strongly typed collection of tree columns.
	''' </summary>
	<Serializable(), ListBindable(False), Editor(GetType(TreeNodeColumnsCollectionEditor), GetType(UITypeEditor))> _
	Public Class TreeColumnsCollection
		Inherits KeyedSubObjectsCollectionBase
		Implements IList, ICollection, IEnumerable, ISerializable, IDeserializationCallback

		' added a ColumnSet member variable
		'
		Private _columnSet As UltraTreeColumnSet = Nothing
		''' <summary>
		''' Used only when the collection is built from a capacity value or restored from serialized
		''' data; the column set constructor keeps this default of 5.
		''' </summary>
		Private _initialCapacity As Integer = 5

		''' <summary>
		''' Creates a new TreeColumnsCollection.
		''' </summary>
		''' <param name="initialCapacity"></param>
		Friend Sub New(ByVal initialCapacity As Integer)
			Me._initialCapacity = initialCapacity
		End Sub

		''' <summary>
		''' Creates a new TreeColumnsCollection.
		''' </summary>
		''' <param name="columnSet"></param>
		Friend Sub New(ByVal columnSet As UltraTreeColumnSet)
			Me._columnSet = columnSet
		End Sub


		''' <summary>
		''' Initializes a collection using deserialization.
		''' </summary>
		''' <param name="info">The SerializationInfo object.</param>
		''' <param name="context">The StreamingContext object.</param>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			' Entries are recognised by value type, not name, so columns are re-added in the order
			' the entries are enumerated.
			For Each entry As SerializationEntry In info

				If TypeOf entry.Value Is UltraTreeNodeColumn Then
					Dim column As UltraTreeNodeColumn = DirectCast(Utils.DeserializeProperty(entry, GetType(UltraTreeNodeColumn), Nothing), UltraTreeNodeColumn)
					If column IsNot Nothing Then
						' InternalAdd skips the handler hookup and column set assignment that
						' InsertHelper does; OnDeserialization does both once the graph is
						' complete.
						Me.InternalAdd(column)
					End If
					Continue For
				End If

				Select Case entry.Name
					Case "Count"
						' Capacity only grows: a stored Count of 2 leaves it at 5, and a Count of
						' 12 raises it to 12.
						_initialCapacity = Math.Max(_initialCapacity, DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), _initialCapacity), Int32))
						Continue For

					Case KeyedSubObjectsCollectionBase.TagSerializationName
						Me.DeserializeTag(info, KeyedSubObjectsCollectionBase.TagSerializationName)
						Continue For
				End Select
			Next entry
		End Sub

		''' <summary>
		''' Writes Count, then each column under its index as the name ("0", "1", ...), then the
		''' tag; the reading constructor ignores those names.
		''' </summary>
		Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
			Utils.SerializeProperty(info, "Count", MyBase.Count)
			For i As Integer = 0 To Me.Count - 1
				Utils.SerializeProperty(info, i.ToString(), Me(i))
			Next i

			Me.SerializeTag(info)
		End Sub

		''' <summary>
		''' Adds a column to the collection.
		''' </summary>
		''' <param name="value">New column to be added.</param>
		''' <returns>The 0 based index at which the column was inserted.</returns>
		Private Function System_Collections_IList_Add(ByVal value As Object) As Integer Implements System.Collections.IList.Add
			Dim column As UltraTreeNodeColumn = TryCast(value, UltraTreeNodeColumn)
			' TryCast turns a value of any other type into Nothing, so non-column values also
			' raise ArgumentNullException.
			If column Is Nothing Then
				Throw New ArgumentNullException("value")
			End If
			Return Me.AddHelper(column, True)
		End Function 'Add

		Private Sub System_Collections_IList_Insert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
			Dim column As UltraTreeNodeColumn = TryCast(value, UltraTreeNodeColumn)
			If column Is Nothing Then
				Throw New ArgumentNullException("value")
			End If
			Me.InsertHelper(index, column, True)
		End Sub

		''' <summary>
		''' Removes a column from the collection.
		''' </summary>
		''' <param name="value">Column to be removed.</param>
		Private Sub System_Collections_IList_Remove(ByVal value As Object) Implements System.Collections.IList.Remove
			Dim column As UltraTreeNodeColumn = TryCast(value, UltraTreeNodeColumn)
			If column Is Nothing Then
				Throw New ArgumentNullException("value")
			End If
			Me.RemoveHelper(column, True)
		End Sub

		''' <summary>
		''' The setter replaces by removing and then inserting at the same index, so listeners get
		''' two change notifications.
		''' </summary>
		Private Property System_Collections_IList_Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
			Get
				Return MyBase.GetItem(index)
			End Get
			Set(ByVal value As Object)
				Dim column As UltraTreeNodeColumn = TryCast(value, UltraTreeNodeColumn)
				If column Is Nothing Then
					Throw New ArgumentNullException("value")
				End If
				' Remove the item from the collection
				Me.RemoveAt(index)

				' Insert the item in the collection
				Me.InsertHelper(index, column, True)
			End Set
		End Property


		''' <summary>
		''' Indexer. Returns a UltraTreeNodeColumn from its key.
		''' </summary>
		Default Public ReadOnly Property Item(ByVal key As String) As UltraTreeNodeColumn
			Get
				Return TryCast(MyBase.GetItem(key), UltraTreeNodeColumn)
			End Get
		End Property

		' added default property to the strongly typed collection
		''' <summary>
		''' Indexer. Returns a UltraTreeNodeColumn from its index.
		''' </summary>
		Default Public ReadOnly Property Item(ByVal index As Integer) As UltraTreeNodeColumn
			Get
				Return TryCast(MyBase.GetItem(index), UltraTreeNodeColumn)
			End Get
		End Property

		Public ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
			Get
				Return False
			End Get
		End Property

		''' <summary>
		''' Returns the associated column set object.
		''' </summary>
		Public ReadOnly Property ColumnSet() As UltraTreeColumnSet
			Get
				Return Me._columnSet
			End Get
		End Property


		''' <summary>
		''' Returns the associated UltraTree.
		''' </summary>
		Public ReadOnly Property Control() As UltraTree
			Get
				' Nothing until a column set is assigned, which is the case after the capacity or
				' deserialization constructors.
				If Me._columnSet Is Nothing Then
					Return Nothing
				End If

				Return Me._columnSet.Control
			End Get
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Protected Overrides ReadOnly Property InitialCapacity() As Integer
			Get
				Return Me._initialCapacity
			End Get
		End Property

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Overrides ReadOnly Property IsReadOnly() As Boolean
			Get
				Return False
			End Get
		End Property


		''' <summary>
		''' Adds a column to the collection.
		''' </summary>
		''' <param name="column">New column to be added.</param>
		''' <returns>The 0 based index at which the column was inserted.</returns>
		Public Function Add(ByVal column As UltraTreeNodeColumn) As Integer
			' Use a helper method to add the column
			Return Me.AddHelper(column, True)
		End Function 'Add

		''' <summary>
		''' Adds a new column to the collection.
		''' </summary>
		''' <param name="key">The key of the new column.</param>
		''' <returns>The newly created column.</returns>
		Public Function Add(ByVal key As String) As UltraTreeNodeColumn
			' The new column takes this collection's column set, which is Nothing if none has been
			' assigned yet.
			Dim column As New UltraTreeNodeColumn(Me._columnSet, key)

			Me.AddHelper(column, True)

			Return column
		End Function


		''' <summary>
		''' Inserts a column at a specific index.
		''' </summary>
		''' <param name="index">Index in collection at which column is to be inserted.</param>
		''' <param name="column">Column to be inserted.</param>
		Friend Sub Insert(ByVal index As Integer, ByVal column As UltraTreeNodeColumn)
			Me.InsertHelper(index, column, True)
		End Sub

		''' <summary>
		''' Removes a specific column from the collection.
		''' </summary>
		''' <param name="value">Column to be removed.</param>
		Public Sub Remove(ByVal value As UltraTreeNodeColumn)

			' Unhook property change notifications. Because these are typically
			' suspended when the controlling collection is in the midst of internal
			' add/remove array operations, we need to manually remove this
			' handler when removing a item
			' 
			RemoveHandler value.SubObjectPropChanged, Me.SubObjectPropChangeHandler

			' Unlike RemoveHelper, this path clears the column's column set reference and raises
			' Columns rather than ColumnSets.
			Me.InternalRemove(value)

			' Verify if the column we removed was the node's text column
			Me.VerifyNodeTextColumn(value)

			' Tell the column to reset its collection reference
			value.InitColumnSet(Nothing)

			Me.NotifyPropChange(PropertyIds.Columns, Nothing)
		End Sub

		''' <summary>
		''' Removes a column from the collection.
		''' </summary>
		''' <param name="index">Index of column to be removed.</param>
		Public Sub RemoveAt(ByVal index As Integer)
			Me.Remove(Me(index))
		End Sub

		''' <summary>
		''' Removes all columns from the collection.
		''' </summary>
		Public Sub Clear()
			Dim i As Integer
			' Walks backwards so removing an item never shifts the index of one still to be
			' visited; per-item notifications are suppressed and a single ColumnSets change is
			' raised at the end.
			For i = Me.Count - 1 To 0 Step -1
				Me.RemoveHelper(Me(i), False)
			Next i

			Me.NotifyPropChange(PropertyIds.ColumnSets)

		End Sub

		''' <summary>
		''' Returns a string representation of the collection.
		''' </summary>
		''' <returns>String representation of the collection.</returns>
		Public Overrides Function ToString() As String
			Return String.Empty
		End Function

		''' <summary>
		''' Returns an instance of this class's enumerator
		''' </summary> 
		Public Function GetEnumerator() As UltraTreeNodeColumnEnumerator
			Return New UltraTreeNodeColumnEnumerator(Me)
		End Function

		''' <summary>
		''' Keeps every column's back-reference in step with the collection's own column set.
		''' </summary>
		Friend Sub InitColumnSet(ByVal columnSet As UltraTreeColumnSet)
			' Save a local reference to the collection
			Me._columnSet = columnSet

			Dim i As Integer
			Dim column As UltraTreeNodeColumn

			For i = 0 To Me.Count - 1
				column = Me(i)
				column.InitColumnSet(columnSet)
			Next i
		End Sub

		Friend Function AddHelper(ByVal column As UltraTreeNodeColumn, ByVal notify As Boolean) As Integer
			' Always insert to maintain the proper sorted order
			Me.InsertHelper(MyBase.Count, column, notify)

			' The column was appended, so its index is the new count less one: with 3 columns it
			' lands at index 3.
			Return MyBase.Count - 1
		End Function 'Add


		Private Sub InsertHelper(ByVal index As Integer, ByVal column As UltraTreeNodeColumn, ByVal notify As Boolean)
			' Moved insertion point code to internal method
			Me.InternalInsert(index, column)

			' Add property change notifications. Because these are typically
			' suspended when the controlling collection is in the midst of internal
			' add/remove array operations, we need to manually add this
			' handler when adding a item
			' 
			AddHandler column.SubObjectPropChanged, Me.SubObjectPropChangeHandler

			' The notification comes after the column is hooked up and has its column set, so
			' listeners see it fully attached.
			column.InitColumnSet(Me._columnSet)

			If notify Then
				Me.NotifyPropChange(PropertyIds.Columns)
			End If
		End Sub

		Private Sub RemoveHelper(ByVal column As UltraTreeNodeColumn, ByVal notify As Boolean)

			' Unhook property change notifications. Because these are typically
			' suspended when the controlling collection is in the midst of internal
			' add/remove array operations, we need to manually remove this
			' handler when removing a item

			RemoveHandler column.SubObjectPropChanged, Me.SubObjectPropChangeHandler

			Me.InternalRemove(column)

			' Verify if the column we removed was the node's text column
			Me.VerifyNodeTextColumn(column)

			If notify Then
				Me.NotifyPropChange(PropertyIds.ColumnSets)
			End If
		End Sub

		' Added method to be called from UltraTree.ShouldSerialize
		Friend Function ShouldSerialize() As Boolean
			' Persist when there is at least one column or a tag to keep.
			Return Me.Count > 0 OrElse Me.ShouldSerializeTag()
		End Function


		Friend Function GetColumnFromKey(ByVal key As String) As UltraTreeNodeColumn
			Return TryCast(Me.GetItem(key), UltraTreeNodeColumn)
		End Function 'GetColumnFromKey


		''' <summary>
		''' Does nothing without a column or an owning set; comparison is by reference.
		''' </summary>
		Private Sub VerifyNodeTextColumn(ByVal column As UltraTreeNodeColumn)

			Dim owningColumnSet As UltraTreeColumnSet = Me.ColumnSet

			If column Is Nothing OrElse owningColumnSet Is Nothing Then
				Return
			End If

			' If we are removing the column that also is the NodeTextColumn
			' then clear the NodeTextColumn reference
			If owningColumnSet.NodeTextColumn Is column Then
				owningColumnSet.NodeTextColumn = Nothing
			End If
		End Sub

		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
			' Bubbles any column property change up as a Columns change, carrying the original
			' change info.
			Me.NotifyPropChange(PropertyIds.Columns, propChangeInfo)
		End Sub

		Private Sub System_Runtime_Serialization_IDeserializationCallback_OnDeserialization(ByVal sender As Object) Implements System.Runtime.Serialization.IDeserializationCallback.OnDeserialization
			For i As Integer = 0 To Me.Count - 1
				Dim column As UltraTreeNodeColumn = Me(i)
				column.InitColumnSet(Me._columnSet)
				AddHandler column.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			Next i

			Me.OnDeserialization()
		End Sub

		''' <summary>
		''' Hook for derived classes, called after restored columns are re-attached.
		''' </summary>
		Protected Overridable Sub OnDeserialization()
		End Sub

		''' <summary>
		''' This class implements a strongly typed enumerator which allows
		''' you to use a For Each to enumerate the collection.
		''' </summary>
		Public Class UltraTreeNodeColumnEnumerator
			Inherits DisposableObjectEnumeratorBase

			''' <summary>
			''' Intialiazes a new enumerator. Internal use only.
			''' </summary>
			''' <param name="columns">The collection to be enumerated.</param>
			Friend Sub New(ByVal columns As TreeColumnsCollection)
				MyBase.New(columns)
			End Sub

			''' <summary>
			''' Returns the current item.
			''' </summary>
			Public Shadows ReadOnly Property Current() As UltraTreeNodeColumn
				Get
					' The cast fails with InvalidCastException if the item is not a column.
					Return DirectCast(DirectCast(Me, IEnumerator).Current, UltraTreeNodeColumn)
				End Get
			End Property

		End Class


	End Class 'TreeColumnsCollection

End Namespace 'Infragistics.Win.UltraWinTree
