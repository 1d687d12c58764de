' Keeps an ordered, keyed list of Owner objects for a calendar info object. The list always holds
' one special unassigned owner, which is created lazily and cannot be removed. Adds, removes,
' clears, moves and swaps go through helpers that wire or unwire each owner's property-change
' handler and bump version counters for keys, positions and visibility, so readers can detect
' changes by comparing numbers. When the calendar's owner data bindings have a binding list, Add,
' Remove and Clear also mirror the change into that list and keep each owner's list index in step.
' Serialization writes the count, the unassigned owner's index and every other owner under its
' index; the deserialization constructor only collects these, and OnDeserialization later rebuilds
' the list.
Imports System.Runtime.Serialization


Namespace Infragistics.Win.UltraWinSchedule
#Region "OwnersCollection Class"

    <Serializable()> _
    Partial Public Class OwnersCollection
        Inherits Infragistics.Shared.KeyedSubObjectsCollectionBase
        Implements ISerializable, IDeserializationCallback

#Region "Member Variables"

        ''' <summary>
        ''' Calendar info that owners are initialized with and whose appointments, notes, visible
        ''' owners and owner data bindings are used; it may be Nothing, and Add, Clear and Remove
        ''' check for that before touching the data source.
        ''' </summary>
        Private calendarInfo As UltraCalendarInfo
        ''' <summary>
        ''' Backing field for UnassignedOwner; it stays Nothing until that property is first read.
        ''' </summary>
        Private _unassignedOwner As Owner
        ''' <summary>
        ''' Key version: bumped by key-change notifications from owners and by BumpVersion, and read
        ''' through VersionOwnerKeys.
        ''' </summary>
        Private versionKeys As Integer
        ''' <summary>
        ''' Position version: bumped by SetOwnerIndex, SwapOwners and BumpVersion, so it changes on
        ''' every reorder, add and removal.
        ''' </summary>
        Private _versionOwnerPositions As Integer
        ''' <summary>
        ''' Visibility version: bumped when an owner's Visible property changes and by BumpVersion.
        ''' </summary>
        Private _versionOwnerVisibility As Integer

        ''' <summary>
        ''' Position the unassigned owner had when serialized; it is set only by the deserialization
        ''' constructor and is 0 if the stream has no such entry.
        ''' </summary>
        Private unassignedOwnerIndex As Integer
        ''' <summary>
        ''' Starting capacity, raised during deserialization to the saved Count when that is larger.
        ''' For example, a saved Count of 45 gives 45, while a Count of 10 keeps 30.
        ''' </summary>
        Private _initialCapacity As Integer = 30
        ''' <summary>
        ''' Both fields carry deserialized owners from the constructor to OnDeserialization, which
        ''' sets them back to Nothing when it is done.
        ''' </summary>
        Private deserializedUnassignedOwner As Owner = Nothing
        Private deserializedItems As System.Collections.ArrayList = Nothing

#End Region ' Member Variables

#Region "Constructors"

        ''' <summary>
        ''' InternalAdd is used directly, so the unassigned owner goes in without AddOwnerHelper.
        ''' Its handler is attached by the UnassignedOwner getter instead. Each version then starts
        ''' at 1 without raising a notification.
        ''' </summary>
        Friend Sub New(ByVal calendarInfo As UltraCalendarInfo)

            Me.calendarInfo = calendarInfo

            InternalAdd(Me.UnassignedOwner)

            Me.versionKeys += 1
            Me._versionOwnerPositions += 1
            Me._versionOwnerVisibility += 1

        End Sub

        ''' <summary>
        ''' Only gathers data. Owners are added in OnDeserialization, which runs after the whole
        ''' object graph has been deserialized.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            Dim member As SerializationEntry
            Dim iterator As SerializationInfoEnumerator = info.GetEnumerator()

            While (iterator.MoveNext())
                member = iterator.Current

                ' Owner-typed entries are checked before the name. Any Owner entry not named
                ' "UnassignedOwner" is one of the index-named entries and is kept in enumeration
                ' order. Entries that deserialize to Nothing are dropped.
                If member.ObjectType Is GetType(Owner) OrElse member.ObjectType.IsSubclassOf(GetType(Owner)) Then
                    Dim temp As Owner = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(member, GetType(Owner), Nothing), Owner)

                    If Not temp Is Nothing Then
                        If member.Name = "UnassignedOwner" Then
                            deserializedUnassignedOwner = temp
                        Else
                            If deserializedItems Is Nothing Then
                                deserializedItems = New ArrayList(_initialCapacity)
                            End If

                            deserializedItems.Add(temp)
                        End If
                    End If
                Else
                    Select Case member.Name
                        ' Max keeps the capacity at 30 or more, whatever Count was saved.
                        Case "Count"
                            _initialCapacity = System.Math.Max(_initialCapacity, _
                                CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(member, GetType(Integer), _initialCapacity), Integer))
                        Case Infragistics.Win.UltraWinSchedule.OwnersCollection.TagSerializationName
                            ' The tag entry is handed to the base class's DeserializeTag.
                            DeserializeTag(member)
                        Case "UnassignedOwnerIndex"
                            unassignedOwnerIndex = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(member, GetType(Integer), unassignedOwnerIndex), Integer)
                    End Select
                End If

            End While
        End Sub
#End Region ' Constructors

#Region "Base-class overrides"

        Public Overrides ReadOnly Property AllowEmptyKeys() As Boolean
            Get
                ' Tells the base class that empty keys are not allowed.
                Return False
            End Get
        End Property

        Protected Overloads Overrides Function CreateArray() As Object()
            ' Builds a typed Owner array of Count elements, since the bound in VB is the upper
            ' index.
            Return New Owner(Me.Count - 1) {}
        End Function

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

        ''' <summary>
        ''' Saves the unassigned owner's current index so it can be put back at the same place.
        ''' Every other owner is written under its own index as the entry name; for example, with
        ''' the unassigned owner at 1, the others are saved as "0", "2", and so on.
        ''' </summary>
        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Count", Me.Count)
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "UnassignedOwnerIndex", Me.UnassignedOwner.Index)

            ' Be sure to save the unassigned owner
            ' The UnassignedOwner property creates the instance so we need to check 
            ' if the object is really modified and if it will be serialized before 
            ' serializing it
            If (Me.UnassignedOwner.ShouldSerialize()) Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "UnassignedOwner", Me.UnassignedOwner)
            End If

            Dim i As Integer
            For i = 0 To Me.Count - 1
                ' The unassigned owner was handled above, so it is skipped here to avoid writing
                ' it twice.
                If (Me.Item(i).IsUnassigned = False) Then
                    Infragistics.Shared.Serialization.Utils.SerializeProperty(info, i.ToString, Me.Item(i))
                End If
            Next

            SerializeTag(info)
        End Sub

        ''' <summary>
        ''' Copies the saved settings onto the live unassigned owner, creating it through the
        ''' property if needed. That owner is then inserted into the collected list at its saved
        ''' index, and everything is added through AddOwnerHelper. For example, saved owners [A, B]
        ''' with index 1 become A, Unassigned, B. If no other owners were saved, only the unassigned
        ''' owner is added.
        ''' </summary>
        Private Sub System_Runtime_Serialization_IDeserializationCallback_OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization
            If Not deserializedUnassignedOwner Is Nothing Then
                Me.UnassignedOwner.InitializeUnassignedOwnerFrom(deserializedUnassignedOwner)
                deserializedUnassignedOwner = Nothing
            End If

            If Not deserializedItems Is Nothing Then
                deserializedItems.Insert(Me.unassignedOwnerIndex, Me.UnassignedOwner)

                Dim item As Object
                For Each item In deserializedItems
                    Me.AddOwnerHelper(TryCast(item, Owner))
                Next

                deserializedItems = Nothing
            Else
                Me.AddOwnerHelper(Me.UnassignedOwner)
            End If
        End Sub

        ''' <summary>
        ''' A Visible change bumps the visibility version and a Key notification bumps the key
        ''' version. Every change, those included, is forwarded wrapped under the Owner property id.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            ' Cast to the correct type of enum instead of doing an expensive unbox using Enum.Format
            If TypeOf propChange.PropId Is PropertyIds AndAlso CType(propChange.PropId, PropertyIds) = PropertyIds.Visible Then
                Me._versionOwnerVisibility += 1
            ElseIf TypeOf propChange.PropId Is Infragistics.Shared.SubObjectBase.NotifyId AndAlso CType(propChange.PropId, Infragistics.Shared.SubObjectBase.NotifyId) = Infragistics.Shared.SubObjectBase.NotifyId.Key Then
                Me.versionKeys += 1
            End If

            ' Call the non-generic version of NotifyPropChange instead of using reflection to invoke the generic version
            Me.NotifyPropChange(PropertyIds.Owner, propChange)
        End Sub
#End Region ' Base-class overrides

#Region "Indexer property"

        ' This is a typesafe indexer that avoids cast operation
        Default Public ReadOnly Property Item(ByVal index As Integer) As Owner
            Get
                ' TryCast yields Nothing instead of throwing if the stored item is not an Owner.
                Return TryCast(GetItem(index), Owner)
            End Get
        End Property

        ' This is a typesafe indexer. It avoids casting the object reference to Owner type.
        Default Public ReadOnly Property Item(ByVal key As String) As Owner
            Get
                Return TryCast(GetItem(key), Owner)
            End Get
        End Property
#End Region ' Indexer property

#Region "Public Properties"

        ''' <summary>
        ''' Created on first read with a fixed key and a name from the localized string resources.
        ''' The handler is attached here, which is why AddOwnerHelper skips attaching it again for
        ''' this owner.
        ''' </summary>
        Public ReadOnly Property UnassignedOwner() As Owner
            Get
                If Me._unassignedOwner Is Nothing Then
                    Me._unassignedOwner = New Owner("{unassigned_owner}")
                    Me._unassignedOwner.Name = SR.GetString("UnassignedOwner_DefaultName")
                    Me._unassignedOwner.InitCalendarInfo(Me.calendarInfo)
                    AddHandler Me._unassignedOwner.SubObjectPropChanged, SubObjectPropChangeHandler
                End If
                Return Me._unassignedOwner
            End Get
        End Property
#End Region ' Public Properties

#Region "Friend Properties"

        Friend ReadOnly Property VersionOwnerKeys() As Integer
            Get
                Return Me.versionKeys
            End Get
        End Property

        Friend ReadOnly Property VersionOwnerPositions() As Integer
            Get
                Return Me._versionOwnerPositions
            End Get
        End Property

        Friend ReadOnly Property VersionOwnerVisibility() As Integer
            Get
                Return Me._versionOwnerVisibility
            End Get
        End Property
#End Region ' Friend Properties

#Region "Friend Methods"

        Friend Sub InitializeDesignTimeSampleOwners()
            ' Samples are added only when the collection holds nothing beyond the unassigned
            ' owner.
            If Me.Count > 1 Then
                Return
            End If

            Dim i As Integer
            For i = 1 To 3
                ' Goes through Add, giving the keys "Owner #1" to "Owner #3", so a bound data
                ' source gets them too.
                Me.Add("Owner #" & i.ToString())
            Next
        End Sub

        ''' <summary>
        ''' Re-points the collection and every owner, including the unassigned one, at the given
        ''' calendar info.
        ''' </summary>
        Friend Sub InitCalendarInfo(ByVal calendarInfo As UltraCalendarInfo)
            Me.calendarInfo = calendarInfo

            Dim owner As Owner
            For Each owner In Me
                owner.InitCalendarInfo(calendarInfo)
            Next owner
        End Sub

        Friend Sub SetOwnerIndex(ByVal owner As Owner, ByVal newIndex As Integer)
            If owner Is Nothing Then
                Throw New ArgumentNullException
            End If

            ' newIndex is checked against Count before the removal. For example, with 4 owners,
            ' moving the first owner to 3 removes it and inserts it at 3 in the 3-item list, which
            ' puts it last.
            If newIndex < 0 OrElse newIndex >= Me.Count Then
                Throw New IndexOutOfRangeException
            End If

            Me.InternalRemove(owner)
            Me.InternalInsert(newIndex, owner)

            ' Only the position version changes; the owner stays wired because it never leaves the
            ' collection.
            Me._versionOwnerPositions += 1

            ' Call the non-generic version of NotifyPropChange instead of using reflection to invoke the generic version
            Me.NotifyPropChange(PropertyIds.Index)
        End Sub

        Friend Function ShouldSerialize() As Boolean
            ' True when any owner exists besides the unassigned one, or when the unassigned owner
            ' itself has something to save.
            Return Me.Count > 1 OrElse Me.UnassignedOwner.ShouldSerialize
        End Function

        Friend Overloads Sub InternalValidateKey(ByVal key As String, ByVal ignoreObject As Infragistics.Shared.IKeyedSubObject)
            ' Exposes the base class's key validation, with an object to pass through, to other
            ' types in the assembly.
            MyBase.ValidateKey(key, ignoreObject)
        End Sub
#End Region ' Friend Methods

#Region "Public Methods"

#Region "Add Method"

        Public Function Add(ByVal key As String) As Owner
            ' Passing Nothing leaves the Owner's own default name in place.
            Return Me.Add(key, Nothing)
        End Function

        Public Function Add(ByVal key As String, ByVal name As String) As Owner

            ' The key is validated before the owner is created, so a rejected key throws before
            ' anything changes.
            ValidateKey(key)

            Dim owner As New Owner(key)

            If Not name Is Nothing Then
                owner.Name = name
            End If

            owner.InitCalendarInfo(Me.calendarInfo)

            Me.AddOwnerHelper(owner)

            ' The data source is touched only when a binding list exists, and only after the owner
            ' has been added to the collection.
            If Not Me.calendarInfo Is Nothing Then
                If Not Me.calendarInfo.DataBindingsForOwners.BindingList Is Nothing Then
                    Me.AddOwnerToDataSource(owner)
                End If
            End If

            Return owner
        End Function
#End Region ' Add Method

        ''' <summary>
        ''' Assigned appointments and notes are removed from the calendar before the owners go. The
        ''' unassigned owner stays.
        ''' </summary>
        Public Sub Clear()
            If Not Me.calendarInfo Is Nothing Then
                Me.calendarInfo.Appointments.RemoveAllAssignedAppointments()
                Me.calendarInfo.Notes.RemoveAllAssignedNotes()
            End If

            Me.ClearHelper(True)
        End Sub

        ''' <summary>
        ''' When removeFromDataSource is False, owners are cleared without touching the bound list.
        ''' BumpVersion runs once at the end, even if nothing was removed.
        ''' </summary>
        Friend Sub ClearHelper(ByVal removeFromDataSource As Boolean)
            Dim i As Integer = 0
            Dim owner As Owner

            Do While i < Me.List.Count
                owner = TryCast(Me.List.Item(i), Owner)

                ' Never wipe out this special 'Unassigned owner
                If Not owner.IsUnassigned Then
                    Me.InternalRemove(owner)
                    RemoveHandler owner.SubObjectPropChanged, SubObjectPropChangeHandler

                    If removeFromDataSource Then
                        If Not Me.calendarInfo Is Nothing Then
                            If Not Me.calendarInfo.DataBindingsForOwners.BindingList Is Nothing Then
                                Me.RemoveOwnerFromDataSource(owner)
                            End If
                        End If
                    End If

                    ' Undoes the increment below so the same slot, which now holds the next owner,
                    ' is checked again. For example, [U, A, B]: at i=1, A is removed, the list
                    ' becomes [U, B], and i is still 1 when B is checked.
                    i -= 1
                End If

                i += 1
            Loop

            Me.BumpVersion()
        End Sub

        ''' <summary>
        ''' Both flags True copies the whole list, including the unassigned owner. Visible only
        ''' copies the calendar's VisibleOwners. Non-visible only sizes the array as Count minus the
        ''' visible count; for example, 5 owners with 3 visible gives 2 slots, filled in collection
        ''' order. Both False returns an empty array. The two filtered branches need calendarInfo to
        ''' be set.
        ''' </summary>
        Public Overloads Function CreateArray(ByVal includeVisibleOwners As Boolean, ByVal includeNonVisibleOwners As Boolean) As Owner()
            Dim ownersArray As Owner() = Nothing

            If includeVisibleOwners Then
                If includeNonVisibleOwners Then
                    ownersArray = New Owner(Me.Count - 1) {}
                    Me.List.CopyTo(ownersArray, 0)
                Else
                    ' Only return visible owners
                    ownersArray = New Owner(Me.calendarInfo.VisibleOwners.Count - 1) {}
                    Me.calendarInfo.VisibleOwners.CopyTo(ownersArray, 0)
                End If
            ElseIf includeNonVisibleOwners Then
                ' Only return NON-visible owners
                ownersArray = New Owner(Me.Count - Me.calendarInfo.VisibleOwners.Count - 1) {}
                If ownersArray.Length > 0 Then
                    Dim owner As Owner
                    Dim i As Integer = 0
                    For Each owner In Me
                        If Not owner.Visible Then
                            ownersArray(i) = owner
                            i += 1
                        End If
                    Next
                End If
            Else
                ' What can I say? If you pass in false for both params...
                ownersArray = New Owner() {}
            End If

            Return ownersArray
        End Function

        Public Function GetEnumerator() As OwnerEnumerator

            ' Returns a typed enumerator so For Each yields Owner without casting.
            Return New OwnerEnumerator(Me)
        End Function

        ''' <summary>
        ''' A linear search where the first match wins. A negative index returns Nothing without
        ''' searching.
        ''' </summary>
        Public Function GetOwnerFromBindingListIndex(ByVal bindingListIndex As Integer) As Owner

            If bindingListIndex >= 0 Then
                Dim owner As Owner
                For Each owner In Me
                    If owner.BindingListIndex = bindingListIndex Then Return owner
                Next owner
            End If

            Return Nothing
        End Function

        Public Function GetOwnerFromBindingListObject(ByVal bindingListObject As Object) As Owner

            Dim owner As Owner
            For Each owner In Me
                ' Compares by reference with Is, so an equal but distinct row does not match.
                ' Passing Nothing returns the first owner that has no list object.
                If owner.BindingListObject Is bindingListObject Then Return owner
            Next owner

            Return Nothing
        End Function

        Public Sub Remove(ByVal owner As Owner)
            ' Removes the owner from the collection first, which runs the validation and deletes
            ' its activity. Only then is the row removed from the data source, using the owner's
            ' stored list index.
            Me.RemoveHelper(owner)

            If Not Me.calendarInfo Is Nothing Then
                If Not Me.calendarInfo.DataBindingsForOwners.BindingList Is Nothing Then
                    Me.RemoveOwnerFromDataSource(owner)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Checks run in order: null, the unassigned owner, then the calendar. An owner without a
        ''' calendar info skips the calendar check and the activity deletion.
        ''' </summary>
        Friend Sub RemoveHelper(ByVal owner As Owner)
            If owner Is Nothing Then
                Throw New ArgumentNullException
            End If

            If owner.IsUnassigned Then
                Throw New ArgumentException("Can't remove special 'UnAssigned' owner")
            End If

            If Not owner.CalendarInfo Is Nothing Then
                If owner.CalendarInfo IsNot Me.calendarInfo Then
                    Throw New ArgumentException("Can't remove an owner from a different calendar info object")
                End If
                owner.DeleteAllActivity()
            End If

            Me.InternalRemove(owner)
            RemoveHandler owner.SubObjectPropChanged, SubObjectPropChangeHandler

            Me.BumpVersion()
        End Sub

        Public Sub RemoveAt(ByVal index As Integer)
            ' Goes through Remove, so the same checks and data-source removal apply. An index
            ' holding the unassigned owner throws ArgumentException.
            Me.Remove(Me.Item(index))
        End Sub

        Public Sub SwapOwners(ByVal owner1 As Owner, ByVal owner2 As Owner)
            If owner1 Is Nothing OrElse owner2 Is Nothing Then
                Throw New ArgumentNullException
            End If

            If Not Me.Contains(owner1) OrElse Not Me.Contains(owner2) Then
                Throw New ArgumentException("Both owners are not in collection.")
            End If

            ' Both indexes are read before either write, because the writes change what each slot
            ' holds.
            Dim indexOwner1 As Integer = owner1.Index
            Dim indexOwner2 As Integer = owner2.Index

            ' Writes straight into List with no remove and insert, so handlers stay wired.
            ' Swapping an owner with itself leaves the order unchanged, but the version is still
            ' bumped.
            Me.List(indexOwner1) = owner2
            Me.List(indexOwner2) = owner1

            Me._versionOwnerPositions += 1

            ' Call the non-generic version of NotifyPropChange instead of using reflection to invoke the generic version
            Me.NotifyPropChange(PropertyIds.Index)
        End Sub
#End Region ' Public Methods

#Region "Private Methods"

        ''' <summary>
        ''' Returns the index InternalAdd assigns. Every add also calls BumpVersion, so
        ''' OnDeserialization bumps the versions once per owner.
        ''' </summary>
        Friend Function AddOwnerHelper(ByVal owner As Owner) As Integer
            If owner IsNot Me._unassignedOwner Then
                AddHandler owner.SubObjectPropChanged, SubObjectPropChangeHandler
            End If

            owner.InitCalendarInfo(Me.calendarInfo)

            Dim ownerIndex As Integer = Me.InternalAdd(owner)
            Me.BumpVersion()

            Return ownerIndex
        End Function

        ''' <summary>
        ''' Used after each add and removal. All three versions move and a single Owner notification
        ''' is raised.
        ''' </summary>
        Friend Sub BumpVersion()
            Me.versionKeys += 1
            Me._versionOwnerPositions += 1
            Me._versionOwnerVisibility += 1

            ' Call the non-generic version of NotifyPropChange instead of using reflection to invoke the generic version
            Me.NotifyPropChange(PropertyIds.Owner)
        End Sub

        ''' <summary>
        ''' Data-source events are unwired while the new row is written, so the writes do not feed
        ''' back into the owner. The descriptors are taken by position: key, name, email, visible,
        ''' then the owner's saved settings. A Nothing descriptor means that field is not mapped and
        ''' is skipped.
        ''' </summary>
        Private Sub AddOwnerToDataSource(ByVal owner As Owner)
            Dim bindings As DataBindingsBase = Me.calendarInfo.DataBindingsForOwners

            Dim bindingList As ComponentModel.IBindingList = bindings.BindingList

            ' Add and remove appointments always unwires but update - for unbound other events
            ' it was not when it should be unwired.
            '
            bindings.WireDataSource(False)

            Dim bindingListObject As Object = bindingList.AddNew()
            DataBindingsBase.BeginEdit(bindingListObject)

            Try
                Dim propDesc As System.ComponentModel.PropertyDescriptor

                propDesc = bindings.PropertyDescriptors(0)
                If Not propDesc Is Nothing Then
                    propDesc.SetValue(bindingListObject, owner.Key)
                End If

                propDesc = bindings.PropertyDescriptors(1)
                If Not propDesc Is Nothing Then
                    propDesc.SetValue(bindingListObject, owner.Name)
                End If

                propDesc = bindings.PropertyDescriptors(2)
                If Not propDesc Is Nothing Then
                    propDesc.SetValue(bindingListObject, owner.EmailAddress)
                End If

                propDesc = bindings.PropertyDescriptors(3)
                If Not propDesc Is Nothing Then
                    propDesc.SetValue(bindingListObject, owner.Visible)
                End If

                propDesc = bindings.PropertyDescriptors(4)
                If Not propDesc Is Nothing Then
                    propDesc.SetValue(bindingListObject, owner.Save())
                End If

                ' Undirty all bound properties in the owner so that no more SetValue calls happen on the
                ' data source.  The SetValue call above will set the dirty flag indirectly since it is bound
                ' prop changes (which reset the dirty flag).  After undirtying all the bound props above,
                ' we need to reset the dirty flag now because the above SetValue calls (used to set the
                ' initial values in the data source) would have set it again.
                owner.UndirtyBoundPropertyValue(OwnerBindablePropIds.All)

            Finally
                ' Runs even if a SetValue call throws, so the row edit is always ended and the
                ' events rewired.
                DataBindingsBase.EndEdit(bindingListObject)
                bindings.WireDataSource(True)
            End Try


            ' Finds the new row by identity with GetObjectForComparison, then stores the row and
            ' its index on the owner. If the row is not found, this throws.
            Dim listIndex As Integer
            For listIndex = 0 To bindingList.Count - 1
                If DataBindingUtils.GetObjectForComparison(bindingList(listIndex)) Is DataBindingUtils.GetObjectForComparison(bindingListObject) Then

                    ' Even though this class implements IDataBoundItem explicitly, we have to cast to IDataBindItem or calling 
                    ' DirtyItem won't call the method on the class and go into a recursive loop, calling itself infinitely, causing
                    ' a stack over flow.
                    CType(owner, IDataBoundItem).ListObject = bindingListObject
                    CType(owner, IDataBoundItem).ListIndex = listIndex
                    Return
                End If
            Next listIndex

            Throw New Exception("Internal: Data binding error -- can't bind new owner.")
        End Sub

        Private Sub RemoveOwnerFromDataSource(ByVal owner As Owner)
            Dim bindings As DataBindingsBase = Me.calendarInfo.DataBindingsForOwners

            Dim bindingList As ComponentModel.IBindingList = bindings.BindingList

            ' Read before the removal, because the owner's stored index is the row to delete.
            Dim listIndex As Integer = CType(owner, IDataBoundItem).ListIndex

            ' Add and remove appointments always unwires but update - for unbound other events
            ' it was not when it should be unwired.
            '
            bindings.WireDataSource(False)

            Dim owners As System.Collections.IList = bindingList

            Try
                ' If RemoveAt fails, the events are rewired and the method returns, leaving every
                ' other owner's index unchanged.
                owners.RemoveAt(listIndex)
            Catch
                ' I don't know why, but there have been some exceptions when
                ' programmatically deleting owners.
                bindings.WireDataSource(True)
                Return
            End Try

            ' The owners we remove from the datasource will still have the listindex set so
            ' we need to reduce the list index for the items get removed after the owner
            ' being removed. We don't need to set the listobject since it's still for the 
            ' item in the datasource.
            '
            bindings.WireDataSource(True)

            ' Each owner after the removed row shifts down by one and takes the row now at its
            ' index. For example, after removing row 2, the owner at 4 moves to 3 and gets
            ' owners(3).
            Dim i As Integer
            For i = 0 To Me.Count - 1
                Dim bdbo As IDataBoundItem = DirectCast(Me.GetItem(i), IDataBoundItem)

                If bdbo.ListIndex > listIndex Then
                    bdbo.ListIndex -= 1
                    bdbo.ListObject = owners(bdbo.ListIndex)
                End If
            Next
        End Sub

        Friend Sub DirtyAllOwners()
            Dim i As Integer
            For i = 0 To Me.Count - 1
                ' Calls DirtyItem through the IDataBoundItem interface for every owner, including
                ' the unassigned one.
                DirectCast(Me.GetItem(i), IDataBoundItem).DirtyItem(False)
            Next i
        End Sub
#End Region ' Private Methods

#Region "OwnerEnumerator Class"

        ''' <summary>
        ''' Enumerates either an OwnersCollection or a VisibleOwnersCollection, with Current
        ''' shadowed to return Owner.
        ''' </summary>
        Public Class OwnerEnumerator
            Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

#Region "Constructors"

            Friend Sub New(ByVal owners As OwnersCollection)
                MyBase.New(owners)
            End Sub

            Friend Sub New(ByVal owners As VisibleOwnersCollection)
                MyBase.New(owners)
            End Sub
#End Region ' Constructors

#Region "Current Property"

            Public Shadows ReadOnly Property Current() As Owner
                Get
                    ' Reads the base Current through IEnumerator; DirectCast throws if the item is
                    ' not an Owner.
                    Return DirectCast(DirectCast(Me, IEnumerator).Current, Owner)
                End Get
            End Property
#End Region ' Current Property

        End Class
#End Region ' OwnerEnumerator Class

    End Class
#End Region ' OwnersCollection Class

End Namespace
