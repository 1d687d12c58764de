#Region "Imports"

Imports System.ComponentModel

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

#End Region

Namespace Infragistics.Win.UltraWinToolbars

#Region "OptionSetsCollection Class"

	''' <summary>
	''' The collection serializes itself through ISerializable: "Count", one entry per set named by
	''' its index, then the tag.
	''' </summary>
	<Serializable()> _
	Public Class OptionSetsCollection
		Inherits KeyedSubObjectsCollectionBase
		Implements System.Runtime.Serialization.ISerializable

		''' <summary>
		''' Constructor.
		''' </summary>
		''' <param name="toolbarsManager">A reference to the object that hosts the collection.</param>
		Friend Sub New(ByVal toolbarsManager As UltraToolbarsManager)
			Me._toolbarsManager = toolbarsManager
		End Sub

#Region "ISerializable Impl"


		''' <summary>
		''' Constructor used for deserialization.
		''' </summary>
		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

			' Sets are recognized by entry type, not by name. Any entry holding an OptionSet or a
			' subclass is taken as a set. Sets are only staged here and join the collection in
			' Initialize.
			For Each entry As System.Runtime.Serialization.SerializationEntry In info

				If entry.ObjectType Is GetType(OptionSet) OrElse entry.ObjectType.IsSubclassOf(GetType(OptionSet)) Then

					Dim optionSet As OptionSet = CType(Utils.DeserializeProperty(entry, GetType(OptionSet), Nothing), OptionSet)

					' A null result is skipped, so an entry that yields nothing drops that set
					' rather than failing the whole load.
					If Not optionSet Is Nothing Then
						Me.DeserializedOptionSets.Add(optionSet)
					End If

					' Continue For keeps a set entry from also being matched against the named
					' cases below.
					Continue For
				End If

				Select Case entry.Name
					Case "Count"
						' Count can only raise the initial capacity, never lower it below the
						' default. For example, a saved Count of 3 leaves 5, and a saved Count of
						' 12 gives 12.
						Me._initialCapacity = Math.Max(Me._initialCapacity, CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._initialCapacity), Integer))

					Case TagSerializationName
						Me.DeserializeTag(entry)
				End Select

			Next

		End Sub

		''' <summary>
		''' Used for serialization
		''' </summary>
		''' <param name="info"></param>
		''' <param name="context"></param>
		Private Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

			' Sets are written under the names "0" to Count-1. The deserializing constructor
			' ignores these names and reads the sets by type.
			Utils.SerializeProperty(info, "Count", Me.Count)

			For i As Integer = 0 To Me.Count - 1
				Utils.SerializeProperty(info, i.ToString(), Me(i))
			Next


			Me.SerializeTag(info)
		End Sub
#End Region       ' ISerializable Impl

		Public Overrides Property All As Object()
			Get
				Return MyBase.All
			End Get
			Set(ByVal Value As Object())
				' Replacing the whole contents at once is refused, so every set has to come in
				' through Add, which hooks its change handler and notifies listeners.
				Throw New NotSupportedException()
			End Set
		End Property

		''' <summary>
		''' Indicates if the InternalAdd method allows duplicate keys. By default
		''' the InternalAdd method does not allow the addition of duplicate keys.
		''' </summary>
		Public Overrides ReadOnly Property AllowDuplicateKeys() As Boolean
			Get
				Return False
			End Get
		End Property

		''' <summary>
		''' Indicates whether null and empty keys are allowed.
		''' </summary>
		Public Overrides ReadOnly Property AllowEmptyKeys() As Boolean
			Get
				Return False
			End Get
		End Property

		''' <summary>
		''' Indexer
		''' </summary>
		Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As OptionSet
			Get
				Return CType(MyBase.GetItem(index), OptionSet)
			End Get
		End Property

		''' <summary>
		''' Returns the item associated with the specific key, or null (Nothing in vb.net) if the 
		''' key was not found. Note. if the collection contains KeyValuePair items, or if it contains
		''' items that are CollectionBase instances then this property will return the item associated
		''' with the specified key. If will not return a KeyValuesPair or Base Collection object 
		''' that itself has the specified key.
		''' </summary>
		Default Public Shadows ReadOnly Property Item(ByVal key As String) As OptionSet
			Get
				Return CType(MyBase.GetItem(key), OptionSet)
			End Get
		End Property

		''' <summary>
		''' The starting point for Capacity. Capacity automatically doubles if
		''' more memory is required.
		''' </summary>
		Protected Overloads Overrides ReadOnly Property InitialCapacity() As Integer
			Get
				Return Me._initialCapacity
			End Get
		End Property

		''' <summary>
		''' Gets the value indicating whether this collection is read-only.
		''' </summary>
		Public Overrides ReadOnly Property IsReadOnly() As Boolean
			Get
				Return False
			End Get
		End Property

		''' <summary>
		''' Gets a reference to the object that hosts the collection.
		''' </summary>
		Public ReadOnly Property ToolbarsManager() As UltraToolbarsManager
			Get
				Return Me._toolbarsManager
			End Get
		End Property


		''' <summary>
		''' Private property - array used to store the optionSets deserialized from layout
		''' </summary>
		''' <remarks>
		''' This array is destroyed once the layout is loaded
		''' </remarks>
		Private ReadOnly Property DeserializedOptionSets() As ArrayList
			Get
				' Created on first use, so the deserializing constructor and Initialize never see
				' Nothing.
				If Me._deserializedOptionSets Is Nothing Then
					Me._deserializedOptionSets = New ArrayList
				End If

				Return Me._deserializedOptionSets
			End Get

		End Property

		''' <summary>
		''' Adds an optionSet to the collection.
		''' </summary>
		''' <param name="obj">An OptionSet to add to the collection.</param>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Overloads Function Add(ByVal obj As Object) As Integer
			' Null and non-OptionSet arguments both raise ArgumentException, not a null reference
			' or cast error.
			If obj Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_33"))
			End If

			Dim optionSet As OptionSet = TryCast(obj, OptionSet)

			If optionSet Is Nothing Then
				Throw New ArgumentException(SR.GetString("LER_Exception_6", obj.GetType().Name))
			End If

			Return InternalAdd(optionSet)
		End Function

		''' <summary>
		''' Adds an optionSet to the collection.
		''' <param name="allowAllUp">Indicates whether more than one item in a set can be in the up position.</param>
		''' <param name="key">The unique identifier for the OptionSet.</param>
		''' </summary>
		Public Overloads Function Add(ByVal allowAllUp As Boolean, ByVal key As String) As Integer
			Dim optionSet As New OptionSet(allowAllUp, key)

			Return InternalAdd(optionSet)
		End Function

		''' <summary>
		''' Clears all the items from the collection.
		''' </summary>
		''' <remarks></remarks>
		Public Sub Clear()
			' Each removal passes False, so listeners get a single OptionSets notification after
			' the loop rather than one per set.
			For Each optionSet As OptionSet In Me
				Me.InternalRemove(optionSet, False)
			Next

			NotifyPropChange(PropertyIds.OptionSets)
		End Sub

		''' <summary>
		''' Returns the collection enumerator.
		''' </summary>
		''' <returns>The enumerator to use when parsing the collection.</returns>
		''' <remarks></remarks>
		Public Shadows Function GetEnumerator() As OptionSetEnumerator
			Return New OptionSetEnumerator(Me)
		End Function

		''' <summary>
		''' Removes an OptionSet from the collection.
		''' </summary>
		''' <param name="optionSet"></param>
		''' <remarks></remarks>
		Public Sub Remove(ByVal optionSet As OptionSet)
			If optionSet Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_34"))
			End If

			Me.InternalRemove(optionSet, True)
		End Sub

		''' <summary>
		''' Removes an OptionSet from the collection.
		''' </summary>
		''' <param name="index"></param>
		''' <remarks></remarks>
		Public Sub RemoveAt(ByVal index As Integer)
			If index >= Me.Count OrElse index < 0 Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_8"))
			End If

			Dim optionSet As OptionSet = Me(index)

			If Not optionSet Is Nothing Then
				Me.InternalRemove(optionSet, True)
			End If
		End Sub


#Region "InitializeOptionSets, enumerator, InternalAdd, and InternalRemove methods"

		''' <summary>
		''' Associates tools with their optionsets, and associates the optionset with the tool based on set property of the tool
		''' (uses this to decided to set the optionset.tool property or just add the tool to the tools collection and deallocate that array).
		''' </summary>
		Friend Sub Initialize(ByVal toolbarsManager As UltraToolbarsManager)
			' Staged sets go through the base add, so no OptionSets notification is raised per set
			' while a layout loads. Sets with a null or empty key are dropped, which keeps the
			' rule that empty keys are not allowed.
			Me._toolbarsManager = toolbarsManager

			For Each optionSet As OptionSet In Me.DeserializedOptionSets
				If Not optionSet.Key Is Nothing AndAlso optionSet.Key.Length >= 1 Then

					MyBase.InternalAdd(optionSet)

					optionSet.Initialize(Me)

					' hook subobject prop change notifications
					AddHandler optionSet.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
			Next

			' Releases the staging list. Reading DeserializedOptionSets afterwards creates a new
			' empty list, so a second call adds nothing.
			Me._deserializedOptionSets = Nothing
		End Sub

		''' <summary>
		''' 'actually adds clone or optionSet created by the user
		''' </summary>
		Friend Overloads Function InternalAdd(ByVal optionSet As OptionSet) As Integer
			' Every set added here forwards its own property changes as a change of the whole
			' collection.
			AddHandler optionSet.SubObjectPropChanged, Me.SubObjectPropChangeHandler

			Dim index As Integer = MyBase.InternalAdd(optionSet)

			Me.NotifyPropChange(PropertyIds.OptionSets)
			Return index
		End Function


		''' <summary>
		''' Internal method to remove an optionset from a OptionSets collection
		''' </summary>
		''' <param name="optionSet">The optionset object to remove</param>
		''' <param name="notifyListeners">Boolean value indicating whether we should notify about this action</param>
		Friend Overloads Sub InternalRemove(ByVal optionSet As OptionSet, ByVal notifyListeners As Boolean)
			If optionSet Is Nothing Then
				Return
			End If

			Me.InternalRemove(optionSet)

			' Since we removed the optionset, set the optionsetkey of the state buttontools 
			' belonging to that optionset to empty string because if there are other optionsets 
			' with same key as the one removed, then the button will start belonging to  wrong 
			' optionset. We don't want that.
			For Each tool As ToolBase In optionSet.Tools
				Dim sbt As StateButtonTool = TryCast(tool, StateButtonTool)
				If Not sbt Is Nothing Then
					sbt.OptionSetKey = String.Empty
				End If
			Next

			' unhook subobject prop change notifications
			RemoveHandler optionSet.SubObjectPropChanged, Me.SubObjectPropChangeHandler

			' Clear passes False here and raises one notification itself once all sets are gone.
			If notifyListeners Then
				Me.NotifyPropChange(PropertyIds.OptionSets)
			End If
		End Sub

#End Region      ' InitializeOptionSets, enumerator, InternalAdd, and InternalRemove methods

		Protected Overrides Sub OnDispose()
			Dim optionSet As OptionSet

			' The collection owns its sets. Each one is unhooked and disposed before the list
			' itself is emptied.
			For Each optionSet In Me
				' unhook subobject prop change notifications
				RemoveHandler optionSet.SubObjectPropChanged, Me.SubObjectPropChangeHandler

				optionSet.Dispose()
			Next

			MyBase.InternalClear()
		End Sub

		''' <summary>
		''' Method use by the  SubObjectPropChangeHandler to actually
		''' ''handle the notification and translate it to a listener notification
		''' </summary>
		''' <param name="propChange">An object containing information regarding the change to notify about.</param>
		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
			' we don't care what property changed in the optionSet. Optionally
			' we could drill down into the OptionSet object itself. However, 
			' for now do the simplest thing and just notify that the optionSets
			' collection changed
			Me.NotifyPropChange(PropertyIds.OptionSets, propChange)
		End Sub


		''' <summary>
		''' Returns a string representation of this collection.
		''' </summary>
		Public Overrides Function ToString() As String
			Dim builder As New System.Text.StringBuilder

			builder.Append(SR.GetString("OptionSetsToStringLiteral"))
			' The text is the localized literal followed by the count. With three sets, it is the
			' literal then "3".
			builder.Append(Me.Count)

			Return builder.ToString()

		End Function

#Region "OptionSetEnumerator Inner Class"

		Public Class OptionSetEnumerator
			Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

			''' <summary>
			''' Constructor
			''' </summary>
			''' <param name="optionSets"></param>
			Public Sub New(ByVal optionSets As OptionSetsCollection)
				MyBase.New(optionSets)
			End Sub


			''' <summary>
			''' Returns the current item in the enumerator
			''' </summary>
			Public Shadows ReadOnly Property Current() As OptionSet
				Get
					Return CType(MyBase.Current, OptionSet)
				End Get
			End Property


		End Class

#End Region      ' OptionSetEnumerator Inner Class

#Region "Data Members"

		''' <summary>
		''' Default starting capacity. Deserialization may raise it but never lowers it.
		''' </summary>
		Private _initialCapacity As Integer = 5
		Private _toolbarsManager As UltraToolbarsManager = Nothing
		Private _deserializedOptionSets As ArrayList = Nothing
#End Region   ' Data Members

	End Class

#End Region  ' OptionSetsCollection Class

End Namespace
