Imports System.ComponentModel
Imports System.Globalization
Imports System.Runtime.Serialization

Imports Infragistics.Win

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

Namespace Infragistics.Win.UltraWinTabbedMdi


	''' <summary>
	''' A collection of mdi tab groups.
	''' </summary>
	''' <remarks>
	''' <p class="body">The collection contains a list of <see cref="MdiTabGroup"/> objects, e.g. the collection
	''' can be accessed via <see cref="UltraTabbedMdiManager.TabGroups"/> and <see cref="MdiTabGroup.TabGroups"/>.
	''' </p>
	''' </remarks>
<Serializable(), TypeConverter(GetType(ExpandableCollectionConverter))> _
Public Class MdiTabGroupsCollection
	Inherits KeyedSubObjectsCollectionBase
	Implements ISerializable, IDeserializationCallback 


#Region "Member Variables"

	Private initialCapacityValue As Integer = 4

#End Region


	''' <summary>
	''' Constructor.
	''' </summary>
	''' <remarks>
	''' <p class="body">The collection contains a list of <see cref="MdiTabGroup"/> objects, e.g. the collection
	''' can be accessed via <see cref="UltraTabbedMdiManager.TabGroups"/> and <see cref="MdiTabGroup.TabGroups"/>.
	''' </p>
	''' <p class="note">
	''' <b>Note</b>: Generally the top level TabGroupsCollection is readonly, to add mdi tab groups to the control
	''' use the UltraTabbedMdiManager.TabGroups.Add method.
	''' </p>
	''' </remarks>
	Public Sub New()
		MyBase.New()
	End Sub


	''' <summary>
	''' Overloaded constructor.
	''' </summary>
	''' <remarks>
	''' <p class="body">The collection contains a list of <see cref="MdiTabGroup"/> objects, e.g. the collection
	''' can be accessed via <see cref="UltraTabbedMdiManager.TabGroups"/> and <see cref="MdiTabGroup.TabGroups"/>.
	''' </p>
	''' <p class="note">
	''' <b>Note</b>: Generally the top level TabGroupsCollection is readonly, to add mdi tab groups to the control
	''' use the UltraTabbedMdiManager.TabGroups.Add method.
	''' </p>
	''' </remarks>
	''' <param name="initialCapacity">The initial capacity of the collection.</param>
	Public Sub New(ByVal initialCapacity As Integer)
		Me.initialCapacityValue = initialCapacity
	End Sub

	Public Sub New(ByVal tabGroups() As MdiTabGroup)
		Me.New()

		If tabGroups Is Nothing Then
			Throw New ArgumentNullException( _
				SR.GetString(Nothing, "LE_V2_Exception_15"), _
				SR.GetString(Nothing, "LE_V2_Exception_16"))
		End If

		' Every element is checked before any is added, so a Nothing element leaves the collection
		' empty.
		For Each tabGroup As MdiTabGroup In tabGroups
			If tabGroup Is Nothing Then
				Throw New ArgumentException(SR.GetString(Nothing, "LE_V2_Exception_17"))
			End If
		Next

		Me.AddRange(tabGroups)
	End Sub

	''' <summary>
	''' Entries are told apart by value type, so the index-based names written on save are never
	''' parsed. Groups are added with InternalAdd and get no change handler here; the
	''' deserialization callback attaches the handlers once the whole graph exists.
	''' </summary>
	Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		' get the count if it's there
		Dim infoEnum As SerializationInfoEnumerator = info.GetEnumerator()
		Do While infoEnum.MoveNext
			Dim entry As System.Runtime.Serialization.SerializationEntry = infoEnum.Current
			If TypeOf (entry.Value) Is MdiTabGroup Then
				Dim tabGroup As MdiTabGroup = _
					CType(Utils.DeserializeProperty(entry, GetType(MdiTabGroup), Nothing), MdiTabGroup)
				If Not tabGroup Is Nothing Then
					Me.InternalAdd(tabGroup)
				End If
			Else
				Select Case entry.Name
					Case "Count"
						' The saved count can only raise the capacity, never lower it. For
						' example, a saved Count of 2 leaves capacity at 4, and a Count of 10
						' raises it to 10.
						initialCapacityValue = Math.Max(initialCapacityValue, CInt(Utils.DeserializeProperty(entry, GetType(System.Int32), initialCapacityValue)))
					Case MdiTabGroupsCollection.TagSerializationName
						Me.DeserializeTag(entry)
				End Select

			End If
		Loop
	End Sub

	''' <summary>
	''' Indexer property.
	''' </summary>
	''' <param name="index">The ordinal position of the <see cref="MdiTabGroup"/> to retrieve.</param> 
	''' <returns>A <see cref="MdiTabGroup"/> or null if no item exists at the specified index.</returns>
	Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As MdiTabGroup 
		Get
			Return TryCast(Me.GetItem(index), MdiTabGroup)
		End Get
	End Property

	''' <summary>
	''' Indexer property.
	''' </summary>
	''' <param name="key">The key of the <see cref="MdiTabGroup"/> to retrieve.</param> 
	''' <returns>A <see cref="MdiTabGroup"/> or null if no item exists at the specified index.</returns>
	Default Public Overloads ReadOnly Property Item(ByVal key As String) As MdiTabGroup
		Get
			return TryCast(Me.GetItem(key), MdiTabGroup)
		End Get
	End Property

	''' <summary>
	''' Returns true if the specified group is in this collection.
	''' </summary>
	''' <param name="tabGroup">The tab group to be checked.</param>
	''' <returns>True if the group is in the collection.</returns>
	Public Overloads Function Contains(ByVal tabGroup As MdiTabGroup) As Boolean
		Return MyBase.Contains(tabGroup)
	End Function

	''' <summary>
	''' GetEnumerator override
	''' </summary>
	''' <returns>MdiTabEnumerator</returns>
	Public Function GetEnumerator() As MdiTabGroupEnumerator
		Return New MdiTabGroupEnumerator(Me)
	End Function


#Region "Non-Public Methods"

	Protected Overrides Function CreateArray() As Object()
		' The VB upper bound is Count - 1, so the array holds exactly Count elements. An empty
		' collection gives a zero-length array.
		Return New MdiTabGroup(Me.Count - 1) {}
	End Function

	Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
		' Only changes coming from a group are wrapped under the MdiTabGroup id. The base handling
		' runs in every case.
		If TypeOf propChange.Source Is MdiTabGroup Then
			Me.NotifyPropChange(TabbedMdiPropertyIds.MdiTabGroup, propChange)
		End If

		MyBase.OnSubObjectPropChanged(propChange)
	End Sub

#Region "Serialization"

	''' <summary>
	''' Used for serialization.
	''' </summary>
	''' <param name="info"></param>
	''' <param name="context"></param>
	Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
	End Sub

	''' <summary>
	''' Invoked when the object is being deserialized.
	''' </summary>
	''' <param name="sender"></param>
	Protected Overridable Sub OnDeserialization(ByVal sender As Object)
	End Sub

#End Region

#End Region

#Region "Internal Methods"

	''' <summary>
	''' Adds a new tab group to the end of the collection.
	''' </summary>
	Friend Overloads Sub Add(ByVal tabGroup As MdiTabGroup)
		Me.Insert(Me.Count, tabGroup)
	End Sub

	Friend Overloads Sub AddRange(ByVal tabGroups() As MdiTabGroup)
		Me.InsertRange(Me.Count, tabGroups)
	End Sub

	Friend Overloads Sub Insert(ByVal index As Integer, ByVal tabGroup As MdiTabGroup)
		' The handler is attached before the insert, so the group's property changes are passed on
		' as soon as it is in the collection.
		AddHandler tabGroup.SubObjectPropChanged, Me.SubObjectPropChangeHandler

		Me.InternalInsert(index, tabGroup)
		Me.NotifyPropChange(TabbedMdiPropertyIds.MdiTabGroup)
	End Sub

	''' <summary>
	''' The index advances after each insert, so the groups keep their array order. For example,
	''' index 2 with three groups places them at 2, 3 and 4. One notice is raised for the whole
	''' range.
	''' </summary>
	Friend Overloads Sub InsertRange(ByVal index As Integer, ByVal tabGroups() As MdiTabGroup)
		For Each tabGroup As MdiTabGroup In tabGroups
			AddHandler tabGroup.SubObjectPropChanged, Me.SubObjectPropChangeHandler

			Me.InternalInsert(index, tabGroup)
			index += 1
		Next

		Me.NotifyPropChange(TabbedMdiPropertyIds.MdiTabGroup)
	End Sub

	''' <summary>
	''' The handler is detached so the removed group no longer raises notices through this
	''' collection.
	''' </summary>
	Friend Overloads Sub Remove(ByVal tabGroup As MdiTabGroup)
		RemoveHandler tabGroup.SubObjectPropChanged, Me.SubObjectPropChangeHandler
		Me.InternalRemove(tabGroup)
		Me.NotifyPropChange(TabbedMdiPropertyIds.MdiTabGroup)
	End Sub

	Friend Overloads Sub Clear()
		' Handlers are detached while the items can still be enumerated, before InternalClear
		' empties the list.
		For Each tabGroup As MdiTabGroup In Me
			RemoveHandler tabGroup.SubObjectPropChanged, Me.SubObjectPropChangeHandler
		Next
		Me.InternalClear()
		Me.NotifyPropChange(TabbedMdiPropertyIds.MdiTabGroup)
	End Sub

	''' <summary>
	''' Returns an IEnumerable object to enumerate items in the group.
	''' </summary>
	''' <param name="leafGroupsOnly">Flag indicating if the returned collection should only contain leaf groups.</param>
	''' <returns>An enumerator.</returns>
	Friend Function GetNestedTabGroups(ByVal leafGroupsOnly As Boolean) As System.Collections.IEnumerable
		Return New NestedMdiTabGroupsCollection(Me, leafGroupsOnly)
	End Function

	''' <summary>
	''' Each GetEnumerator call builds a fresh enumerator, so separate For Each passes do not share
	''' position.
	''' </summary>
	Private Class NestedMdiTabGroupsCollection
		Implements System.Collections.IEnumerable

		Private groupsWithTabsOnly As Boolean
		Private tabGroups As MdiTabGroupsCollection 

		Friend Sub New(ByVal tabGroups As MdiTabGroupsCollection, ByVal groupsWithTabsOnly As Boolean)
			Me.tabGroups = tabGroups
			Me.groupsWithTabsOnly = groupsWithTabsOnly
		End Sub

		#Region "IEnumerable Implementation"

		Private Function System_Collections_IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
			Return New NestedMdiTabGroupEnumerator(tabGroups, groupsWithTabsOnly)
		End Function

		#End Region
	End Class

	''' <summary>
	''' This is a depth-first walk. The stack holds the collection that contains the current group,
	''' with the root at the bottom.
	''' </summary>
	Private Class NestedMdiTabGroupEnumerator
		Implements System.Collections.IEnumerator 

		Private rootTabGroups As MdiTabGroupsCollection
		Private leafGroupsOnly As Boolean
		Private currentGroup As MdiTabGroup
		Private parentCollectionStack As System.Collections.Stack

		Friend Sub New(ByVal rootTabGroups As MdiTabGroupsCollection, ByVal leafGroupsOnly As Boolean)
			Me.rootTabGroups = rootTabGroups
			Me.leafGroupsOnly = leafGroupsOnly
			Me.parentCollectionStack = New System.Collections.Stack(3)

			CType(Me, IEnumerator).Reset()
		End Sub

		#Region "IEnumerator Implementation"

		#Region "Properties"

		Private ReadOnly Property Current() As Object Implements IEnumerator.Current
			Get
				Return Me.currentGroup
			End Get
		End Property

		#End Region

		#Region "Methods"

		Private Function MoveNext() As Boolean Implements IEnumerator.MoveNext
			' An empty root yields nothing.
			If rootTabGroups.Count = 0 Then
				Return False
			End If

			Dim tabGroupToReturn As MdiTabGroup = Nothing
			Dim tabGroup As MdiTabGroup = If(Me.currentGroup Is Nothing, rootTabGroups.Item(0), Me.currentGroup)

			' if this is the first move check the item at 0
			If Me.currentGroup Is Nothing AndAlso (Not leafGroupsOnly OrElse tabGroup.HasTabs) Then
				tabGroupToReturn = tabGroup
			ElseIf tabGroup.HasTabGroups Then
				' This descends into the first child, pushing each collection entered. In
				' leaf-only mode it keeps descending until it reaches a group without child
				' groups.
				While tabGroupToReturn Is Nothing AndAlso tabGroup.HasTabGroups

					parentCollectionStack.Push(tabGroup.TabGroups)
					tabGroup = tabGroup.TabGroups(0)

					If Not tabGroup.HasTabGroups OrElse Not leafGroupsOnly Then
						tabGroupToReturn = tabGroup
					End If

				End While
			Else
				' Otherwise the walk moves to the next sibling. When the siblings are used up, it
				' climbs to the parent and pops its collection, stopping at the root collection.
				While tabGroupToReturn Is Nothing
					Dim currentCollection As MdiTabGroupsCollection = TryCast(parentCollectionStack.Peek, MdiTabGroupsCollection)
					' A non-negative Index is used directly. Otherwise the position is looked up
					' in the collection on top of the stack.
					Dim index As Integer = If(tabGroup.Index >= 0, tabGroup.Index, currentCollection.IndexOf(tabGroup))

					If index < currentCollection.Count - 1 Then
						tabGroup = currentCollection(index + 1)

						If tabGroup.HasTabGroups AndAlso leafGroupsOnly Then
							While tabGroup.HasTabGroups

								parentCollectionStack.Push(tabGroup.TabGroups)
								tabGroup = tabGroup.TabGroups(0)

								If Not tabGroup.HasTabGroups OrElse Not leafGroupsOnly Then
									tabGroupToReturn = tabGroup
								End If
							End While
						Else
							tabGroupToReturn = tabGroup
						End If
					ElseIf currentCollection Is rootTabGroups OrElse tabGroup.Parent Is Nothing Then
						Exit While
					Else
						tabGroup = tabGroup.Parent
						parentCollectionStack.Pop()
					End If

				End While
			End If

			' At the end of the walk, currentGroup keeps the last group returned.
			If Not tabGroupToReturn Is Nothing Then
				Me.currentGroup = tabGroupToReturn
			End If
			Return Not tabGroupToReturn Is Nothing
		End Function

		Private Sub Reset() Implements IEnumerator.Reset
			Me.currentGroup = Nothing
			Me.parentCollectionStack.Clear()
			' The root is pushed so the first sibling step has a collection to peek at.
			Me.parentCollectionStack.Push(rootTabGroups)
		End Sub

		#End Region

		#End Region
	End Class

	''' <summary>
	''' Class for enumerating the specialized <see cref="MdiTabGroup"/> collection 
	''' </summary>
	Public Class MdiTabGroupEnumerator
		Inherits DisposableObjectEnumeratorBase

		#Region "Constructor"
		Public Sub New(ByVal collection As MdiTabGroupsCollection)
			MyBase.New(collection)
		End Sub 
		#End Region 

		#Region "Base Class Overrides"
		#Region "Properties"
		''' <summary>
		''' Returns the current <see cref="MdiTabGroup"/> in the underlying collection
		''' </summary>
		Public Shadows ReadOnly Property Current() As MdiTabGroup
			Get
				' This yields Nothing when the underlying item is not an MdiTabGroup.
				Return TryCast(CType(Me, System.Collections.IEnumerator).Current, MdiTabGroup)
			End Get
		End Property
		#End Region 
		#End Region 
	End Class

#End Region

#Region "Properties"

	''' <summary>
	''' Callers always see a read-only collection. Changes go only through the Friend Add, Insert,
	''' Remove and Clear members.
	''' </summary>
	Public Overrides ReadOnly Property IsReadOnly() As Boolean
		Get
			Return True
		End Get
	End Property

	Protected Overrides ReadOnly Property InitialCapacity() As Integer
		Get
			Return Me.initialCapacityValue
		End Get
	End Property

#End Region

#Region "ISerializable Members"

	Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

		Utils.SerializeProperty(info, "Count", Me.Count)
		Dim i As Integer

		' Each group is stored under its position, and "Count" is stored too. The deserialization
		' constructor uses the count only to size capacity.
		For i = 0 To Me.Count - 1
			' Use the index as the name instead of the key
			Utils.SerializeProperty(info, i.ToString(), Me(i))
		Next i

		If Me.ShouldSerializeTag() Then
			Me.SerializeTag(info)
		End If

		' The overridable hook runs after the base entries are written, so subclasses can add
		' their own entries to the same info.
		Me.GetObjectData(info, context)
	End Sub

#End Region

#Region "IDeserializationCallback implementation"

	''' <summary>
	''' Handlers are attached here rather than in the deserialization constructor, after the graph
	''' is complete.
	''' </summary>
	Private Sub System_Runtime_Serialization_IDeserializationCallback_OnDeserialization(ByVal sender As Object) Implements System.Runtime.Serialization.IDeserializationCallback.OnDeserialization
		For Each tabGroup As MdiTabGroup In Me
			AddHandler tabGroup.SubObjectPropChanged, Me.SubObjectPropChangeHandler
		Next

		Me.OnDeserialization(sender)
	End Sub 'System_Runtime_Serialization_IDeserializationCallback_OnDeserialization
#End Region

End Class 'MdiTabGroupsCollection

End Namespace
