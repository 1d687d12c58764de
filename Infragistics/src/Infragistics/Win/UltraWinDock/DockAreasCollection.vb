' An ordered, keyed collection of a manager's DockAreaPanes. Every insertion goes through
' InternalInsertPane, which rejects duplicates and foreign managers, hooks SubObjectPropChanged
' and notifies the manager. Removals unhook the pane and clear its link. The order is also encoded
' as a linked list through each pane's DockedBefore: UpdateDockAreaPositions writes the links, and
' RepositionBasedOnDockedBefore rebuilds the order from them while there is no manager or the
' manager is initializing. Serialization writes Count followed by the panes by index.
#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Collections
Imports System.Security.Permissions
Imports System.Runtime.Serialization
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
#End Region ' Imports

Namespace Infragistics.Win.UltraWinDock

	<Serializable> _
	<Editor(GetType(DockablePanesCollectionEditor), GetType(System.Drawing.Design.UITypeEditor))> _
	<TypeConverter(GetType(PanesCollectionConverter))> _
	Public Class DockAreasCollection
		Inherits KeyedSubObjectsCollectionBase
		Implements ISerializable, IDeserializationCallback, IEnumerable

#Region "Member Variables"

		''' <summary>
		''' Marks the last area in the DockedBefore chain.
		''' </summary>
		Friend Shared SentinalEnd As Guid
		Private manager As UltraDockManager = Nothing
		''' <summary>
		''' Raised to the serialized Count when that is larger, and never goes below 5.
		''' </summary>
		Private _initialCapacity As Integer = 5

#End Region ' Member Variables

#Region "Constructor"

		Friend Sub New()
			MyBase.New()
		End Sub ' New

#End Region ' Constructor

#Region "Deserializing Constructor"

		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New()

			For Each entry As System.Runtime.Serialization.SerializationEntry In info

				' An entry whose value is a DockAreaPane is treated as a pane whatever its name.
				' Other entries are matched by name.
				If TypeOf entry.Value Is DockAreaPane Then
					Dim pane As DockAreaPane = CType(Utils.DeserializeProperty(entry, GetType(DockAreaPane), Nothing), DockAreaPane)

					If Not pane Is Nothing Then
						Me.InternalAdd(pane)
					End If
				Else
					Select Case String.IsInterned(entry.Name)
						Case "Count"
							' For example, a serialized Count of 3 leaves the capacity at 5, while
							' a Count of 12 sets it to 12.
							Me._initialCapacity = Math.Max(Me._initialCapacity, CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._initialCapacity), Integer))
						Case MyBase.TagSerializationName
							Me.DeserializeTag(entry)
					End Select
				End If

			Next entry
		End Sub ' New

#End Region ' Deserializing Constructor

#Region "Properties"

		Public Overrides ReadOnly Property IsReadOnly As Boolean
			Get
				Return False
			End Get
		End Property

		Default Overloads Public ReadOnly Property Item(ByVal index As Integer) As DockAreaPane
			Get
				Return TryCast((Me.GetItem(index)), DockAreaPane)
			End Get
		End Property

		Default Overloads Public ReadOnly Property Item(ByVal key As String) As DockAreaPane
			Get
				Return TryCast((Me.GetItem(key)), DockAreaPane)
			End Get
		End Property

		Protected Overrides ReadOnly Property InitialCapacity As Integer
			Get
				Return Me._initialCapacity
			End Get
		End Property

#End Region ' Properties

#Region "Methods"

#Region "Add"

		Public Function Add(ByVal pane As DockAreaPane) As Integer
			' The returned index is where the pane was appended. The reorder that follows can move
			' it, but only when there is no manager or the manager is initializing.
			Dim n As Integer = Me.InternalInsertPane(pane, Me.Count)

			Me.RepositionBasedOnDockedBefore()

			Me.NotifyPropChange(PropertyIds.DockAreaAdded)

			Return n
		End Function

#End Region ' Add

#Region "AddRange"

		Public Sub AddRange(ByVal panes As DockAreaPane())

			For Each pane As DockAreaPane In panes
				' All panes are inserted first, so one reorder and one notification cover the
				' whole range.
				Me.InternalInsertPane(pane, Me.Count)
			Next pane

			Me.RepositionBasedOnDockedBefore()

			Me.NotifyPropChange(PropertyIds.DockAreaAddRange)

		End Sub

#End Region ' AddRange

#Region "Adding with Creation"

#Region "Add (DockedLocation)"

		Public Function Add(ByVal location As DockedLocation) As DockAreaPane
			Return Me.Add(location, Nothing)
		End Function

#End Region ' Add (DockedLocation)

#Region "Add (DockedLocation, Key)"

		Public Function Add(ByVal location As DockedLocation, ByVal key As String) As DockAreaPane
			Dim pane As New DockAreaPane(location, key)

			Me.Add(pane)

			Return pane
		End Function

#End Region ' Add (DockedLocation, Key)

#End Region ' Adding with Creation

#Region "Clear"

		Public Sub Clear()

			' With a manager attached, each pane's link is cleared, its handler removed and the
			' manager told before the list is emptied.
			If Not Me.manager Is Nothing Then

				For Each pane As DockAreaPane In Me

					pane.DockedBefore = Guid.Empty

					RemoveHandler pane.SubObjectPropChanged, Me.SubObjectPropChangeHandler

					' Notify the manager that the pane is going away.
					Me.manager.PaneRemoved(pane)
				Next pane

			End If

			Me.InternalClear()
			Me.NotifyPropChange(PropertyIds.DockAreaClear)

		End Sub

#End Region ' Clear

#Region "Insert"

		Public Sub Insert(ByVal pane As DockAreaPane, ByVal index As Integer)

			' Unlike Add, Insert neither reorders by DockedBefore nor rewrites the links.
			Me.InternalInsertPane(pane, index)
			Me.NotifyPropChange(PropertyIds.DockAreaInsert)

		End Sub

#End Region ' Insert

#Region "Remove"

		Public Sub Remove(ByVal key As String)
			Dim pane As DockAreaPane = Me.Item(key)

			' Throw an exception if not found.
			Me.Remove(pane)
		End Sub

		Public Sub Remove(ByVal pane As DockAreaPane)
			' A pane that is not in the collection, including Nothing, throws ArgumentException.
			If Not Me.Contains(pane) Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_22"))
			End If

			RemoveHandler pane.SubObjectPropChanged, Me.SubObjectPropChangeHandler

			pane.DockedBefore = Guid.Empty

			If Not Me.manager Is Nothing Then
				Me.manager.PaneRemoved(pane)
			End If

			Me.InternalRemove(pane)

			' The links are rewritten so the remaining chain skips the removed pane.
			Me.UpdateDockAreaPositions()

			Me.NotifyPropChange(PropertyIds.DockAreaRemove)
		End Sub

		Public Sub RemoveAt(ByVal index As Integer)
			Me.Remove(Me.Item(index))
		End Sub

#End Region ' Remove

#Region "GetEnumerator"

		Public Overloads Function GetEnumerator() As DockAreaPaneEnumerator
			Return New DockAreaPaneEnumerator(Me)
		End Function 'GetEnumerator

#End Region ' GetEnumerator

#Region "InitControl (Internal)"

		Friend Sub InitControl(ByVal manager As UltraDockManager)
			' Rebinding to the same manager does nothing. Otherwise each pane is bound to the new
			' manager, and the manager is notified only when it is not Nothing.
			If manager Is Me.manager Then
				Return
			End If

			Me.manager = manager

			For Each pane As DockAreaPane In Me
				pane.InitControl(Me.manager)

				If Not Me.manager Is Nothing Then
					Me.manager.PaneAdded(pane)
				End If
			Next pane
		End Sub

#End Region ' InitControl (Internal)

#Region "CreateArray"

		Protected Overrides Function CreateArray() As Object()
			' VB array bounds are inclusive, so an upper bound of Count - 1 gives exactly Count
			' elements.
			Return New DockAreaPane(Me.Count - 1) {}
		End Function

#End Region ' CreateArray

#Region "SubObjectPropChanged"

		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
			If TypeOf propChange.Source Is DockAreaPane Then
				' A change from any contained pane is re-raised as a DockAreaPane notification
				' that wraps the original.
				Me.NotifyPropChange(PropertyIds.DockAreaPane, propChange)
			End If
		End Sub

#End Region ' SubObjectPropChanged

#Region "Private Methods"

#Region "InternalAdd"

		' This is called internally when a new pane is added.
		Private Function InternalInsertPane(ByVal pane As DockAreaPane, ByVal index As Integer) As Integer
			If pane Is Nothing Then
				Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_27"))
			End If


			' A pane already in the list returns its existing index without being hooked again.
			If Me.Contains(pane) Then
				Return Me.IndexOf(pane)
			End If


			' With no manager, or at design time, a different instance with the same
			' InternalIdString counts as a duplicate. Its index is returned and nothing is
			' inserted.
			If (Me.manager Is Nothing OrElse Me.manager.IsDesignMode) Then
				For Each p As DockAreaPane In Me
					If pane.InternalIdString = p.InternalIdString Then
						Return Me.IndexOf(p)
					End If
				Next p
			End If

			' A pane already bound to another manager throws NotSupportedException.
			If Not pane.Manager Is Nothing AndAlso _
				Not Me.manager Is Nothing AndAlso Not pane.Manager Is Me.manager Then
				Throw New NotSupportedException(SR.GetString("LE_V2_Exception_5"))
			End If

			' The index is clamped into 0..Count. With Count 3, an index of 7 becomes 3 and an
			' index of -2 becomes 0.
			If index > Me.Count Then
				index = Me.Count
			ElseIf index < 0 Then
				index = 0
			End If

			Me.InternalInsert(index, pane)
			AddHandler pane.SubObjectPropChanged, Me.SubObjectPropChangeHandler

			' Set the pane's manager.
			'
			If Not Me.manager Is Nothing Then
				pane.InitControl(Me.manager)

				' Notify the manager that a new pane has been added.
				Me.manager.PaneAdded(pane)
			End If

			Return index
		End Function

#End Region ' InternalAdd

#Region "FromId"

		Private Shared Function FromId(ByVal id As Guid, ByVal collection As IList) As DockAreaPane
			' Guid.Empty never matches, so unlinked panes resolve to Nothing.
			If id <> Guid.Empty Then
				For Each pane As DockAreaPane In collection
					If pane.InternalId = id Then
						Return pane
					End If
				Next pane
			End If

			Return Nothing
		End Function

#End Region ' FromId

#Region "RepositionBasedOnDockedBefore"

		''' <summary>
		''' Rebuilds the order back to front from DockedBefore. Take A→B, B→C, C→SentinalEnd, in any
		''' stored order. The first pass picks the pane whose link matches no pane (C). Each later
		''' pass picks the pane linking to the one just placed (B, then A). Each pick is inserted at
		''' the front, giving A, B, C.
		''' </summary>
		Private Sub RepositionBasedOnDockedBefore()
			Dim paneCount As Integer = Me.Count

			' No need to reposition anything if there are no panes present.
			If paneCount = 0 Then
				Return
			End If

			' Returns early once a manager is attached and has finished initializing.
			If Not Me.manager Is Nothing AndAlso Not Me.manager.IsInitializing Then
				Return
			End If


			' There is at least one dock area present at this point.
			Dim unordered As New ArrayList(Me.All)
			' The copy keeps every pane resolvable by FromId while unordered shrinks.
			Dim original As ArrayList = TryCast(unordered.Clone(), ArrayList)

			' Need to reset the internal array in case we were called 
			' on some sort of post layout.
			' 
			Me.InternalClear()

			Dim prevPaneProcessed As DockAreaPane = Nothing

			For i As Integer = 0 To paneCount - 1
				Dim pane As DockAreaPane = Nothing

				' Iterate backwards through the unordered array.
				For j As Integer = unordered.Count - 1 To 0 Step -1
					Dim currentUnordered As DockAreaPane = TryCast(unordered(j), DockAreaPane)

					' Try to find the pane of the current unordered pane.
					Dim position As DockAreaPane = DockAreasCollection.FromId(currentUnordered.DockedBefore, original)

					' If the position is null, this is the first pane.
					If position Is Nothing OrElse position Is prevPaneProcessed Then
						pane = currentUnordered
						Exit For
					End If

					' When no exact match is found, the fallback keeps replacing the candidate
					' unless the current candidate is the SentinalEnd tail.
					If pane Is Nothing Then
						pane = currentUnordered
					ElseIf Not pane Is Nothing AndAlso pane.DockedBefore <> DockAreasCollection.SentinalEnd Then
						pane = currentUnordered
					End If
				Next j

				' Inserting at index 0 makes the list grow from the tail toward the head.
				Me.InternalInsert(0, pane)
				unordered.Remove(pane)

				prevPaneProcessed = pane
			Next i

			' The links are rewritten so they match the final order exactly.
			Me.UpdateDockAreaPositions()
		End Sub

#End Region ' RepositionBasedOnDockedBefore

#Region "UpdateDockAreaPositions"

		Private Sub UpdateDockAreaPositions()
			Dim oneUp As DockAreaPane = Nothing

			' Loop thru all of the panes, setting up the linked list.
			For i As Integer = Me.Count - 1 To 0 Step -1
				Dim cur As DockAreaPane = Me.Item(i)

				cur.DockedBefore = If((oneUp Is Nothing), DockAreasCollection.SentinalEnd, oneUp.InternalId)
				oneUp = cur
			Next i

		End Sub

#End Region ' UpdateDockAreaPositions

#End Region ' Private Methods

#End Region ' Methods

#Region "ISerializable.GetObjectData"

		Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
			' Count is read back only as a capacity hint. Panes are written under their index
			' names and recognized on load by value type.
			Utils.SerializeProperty(info, "Count", Me.Count)

			For i As Integer = 0 To Me.Count - 1
				Utils.SerializeProperty(info, i.ToString(), Me.Item(i))
			Next i

			Me.SerializeTag(info)
		End Sub

#End Region ' ISerializable.GetObjectData

#Region "IDeserializationCallback.OnDeserialization"

		Private Sub IDeserializationCallback_OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization

			For Each item As DockAreaPane In Me
				' The deserializing constructor adds panes with InternalAdd rather than
				' InternalInsertPane, so their change handlers are hooked here.
				AddHandler item.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			Next item

		End Sub

#End Region ' IDeserializationCallback.OnDeserialization

#Region "IEnumerable.GetEnumerator"

		Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
			' While the manager is serializing, enumeration goes through
			' SerializablePaneEnumerator. Otherwise it uses the typed enumerator.
			If Not Me.manager Is Nothing AndAlso Me.manager.IsSerializing Then
				Return New SerializablePaneEnumerator(Me, Me.manager)
			End If

			Return Me.GetEnumerator()
		End Function

#End Region ' IEnumerable.GetEnumerator

	End Class

End Namespace
