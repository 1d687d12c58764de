' Holds the ordered, keyed list of UltraTreeColumnSet objects for an UltraTree and keeps each
' member tied to the owning control and to change notification. Every add and insert path funnels
' into InsertHelper, which stores the set, subscribes to its SubObjectPropChanged event, hands it
' the owning control and then raises a ColumnSets change, while the remove paths unsubscribe
' before removing. Child property changes are re-raised as ColumnSets changes, so listeners on the
' collection see edits inside any set. On deserialization, sets are first added directly to the
' list, and only the IDeserializationCallback step later attaches handlers and the control.
#Region "Imports"

Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

#End Region


Namespace Infragistics.Win.UltraWinTree

    ''' <summary>
	''' A collection of <see cref="UltraTreeColumnSet"/> objects.		
	''' </summary>
    <Serializable()> _
    <ListBindable(False)> _
    <Editor(GetType(Infragistics.Shared.KeyedSubObjectsCollectionBase.KeyedSubObjectsCollectionEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Class ColumnSetsCollection
        Inherits KeyedSubObjectsCollectionBase
        Implements IList, ICollection, IEnumerable, System.Runtime.Serialization.ISerializable, System.Runtime.Serialization.IDeserializationCallback

#Region "Public Methods"

        Friend Sub New(ByVal initialCapacity As Integer)
            Me.m_initialCapacity = initialCapacity
        End Sub

        ''' <summary>
        ''' The capacity constructor leaves owningControl as Nothing, so sets added before
        ''' InitControl is called receive Nothing as their control.
        ''' </summary>
        Friend Sub New(ByVal owningControl As UltraTree)
            Me.owningControl = owningControl
        End Sub

#Region "Serialization Constructor"

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

            ' Entry names are not used to find the sets; any entry whose value is an
            ' UltraTreeColumnSet is appended, so the order follows the SerializationInfo
            ' enumeration order.
            Dim enumerator As System.Runtime.Serialization.SerializationInfoEnumerator = info.GetEnumerator()

            While enumerator.MoveNext
                Dim entry As System.Runtime.Serialization.SerializationEntry = enumerator.Current

                If TypeOf entry.Value Is UltraTreeColumnSet Then
                    Dim columnSet As UltraTreeColumnSet = CType(Utils.DeserializeProperty(entry, GetType(UltraTreeColumnSet), Nothing), UltraTreeColumnSet)

                    If Not columnSet Is Nothing Then
                        ' Adding straight to List skips InsertHelper, so no event handler, control
                        ' or notification is set up here; OnDeserialization does that once the
                        ' whole graph exists.
                        Me.List.Add(columnSet)
                    End If
                Else

                    Select Case entry.Name
                        Case "Count"
                            ' The stored count can only raise the capacity, never lower it: with
                            ' the default of 5 and a saved Count of 3 the capacity stays 5, and
                            ' with a Count of 8 it becomes 8.
                            Me.m_initialCapacity = Math.Max( _
                                        Me.m_initialCapacity, _
                                        DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me.m_initialCapacity), Integer))
                        Case Me.TagSerializationName
                            Me.DeserializeTag(info, Me.TagSerializationName)
                        Case Else
                            ' do nothing
                    End Select

                End If
            End While
        End Sub

        Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
            ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

            ' Writes Count first, then each set under its index as the name ("0", "1", ...), which
            ' matches how the constructor takes sets by type and reads Count by name.
            Utils.SerializeProperty(info, "Count", Me.Count)

            For i As Integer = 0 To Me.Count - 1
                Utils.SerializeProperty(info, i.ToString(), Me(i))
            Next


            Me.SerializeTag(info)
        End Sub

#End Region 'Serialization Constructor

        ''' <summary>
        ''' The IList members accept only UltraTreeColumnSet; Nothing or any other type fails the
        ''' TryCast and raises ArgumentException before the collection is touched.
        ''' </summary>
        Private Function System_Collections_IList_Add(ByVal value As Object) As Integer Implements IList.Add
            Dim columnSet As UltraTreeColumnSet = TryCast(value, UltraTreeColumnSet)

            If columnSet Is Nothing Then
                Throw New ArgumentException()
            End If

            Return Me.AddHelper(columnSet, True)
        End Function

        Private Sub System_Collections_IList_Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
            Dim columnSet As UltraTreeColumnSet = TryCast(value, UltraTreeColumnSet)

            If columnSet Is Nothing Then
                Throw New ArgumentException()
            End If

            Me.InsertHelper(index, columnSet, True)
        End Sub

        Private Sub System_Collections_IList_Remove(ByVal value As Object) Implements IList.Remove
            Dim columnSet As UltraTreeColumnSet = TryCast(value, UltraTreeColumnSet)

            If columnSet Is Nothing Then
                Throw New ArgumentException()
            End If

            Me.RemoveHelper(columnSet, True)
        End Sub

        Private Property System_Collections_IList_Item(ByVal index As Integer) As Object Implements IList.Item
            Get
                Return Me.GetItem(index)
            End Get
            Set(ByVal Value As Object)
                Dim columnSet As UltraTreeColumnSet = TryCast(Value, UltraTreeColumnSet)

                If columnSet Is Nothing Then
                    Throw New ArgumentException()
                End If

                ' Replacing an item is a remove followed by an insert at the same index, so
                ' listeners get two ColumnSets notifications and the old set's handler is
                ' detached.
                Me.RemoveAt(index)
                Me.InsertHelper(index, columnSet, True)

            End Set
        End Property

        Public Overloads ReadOnly Default Property Item(ByVal key As String) As UltraTreeColumnSet
            Get
                Return TryCast(Me.GetItem(key), UltraTreeColumnSet)
            End Get
        End Property

        Public Overloads ReadOnly Default Property Item(ByVal index As Integer) As UltraTreeColumnSet
            Get
                Return TryCast(Me.GetItem(index), UltraTreeColumnSet)
            End Get
        End Property

        ''' <summary>
        ''' Returning False means the keyed base does not allow more than one set with an empty key.
        ''' </summary>
        Protected Overrides ReadOnly Property AllowMultipleEmptyKeys() As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property Control() As UltraTree
            Get
                Return Me.owningControl
            End Get
        End Property

#Region "InitialCapacity"
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Protected Overrides ReadOnly Property InitialCapacity() As Integer
            Get
                Return Me.m_initialCapacity
            End Get
        End Property
#End Region 'InitialCapacity

#Region "IsReadOnly"
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return False
            End Get
        End Property
#End Region 'IsReadOnly

        ''' <summary>
        ''' Adds an ColumnSet to the collection
        ''' </summary>
        Public Function Add(ByVal columnSet As UltraTreeColumnSet) As Integer
            Return Me.AddHelper(columnSet, True)
        End Function

        ''' <summary>
        ''' The new set is built with the current owning control and the given key; InsertHelper
        ''' will call InitControl on it again with that same control.
        ''' </summary>
        Public Function Add(ByVal key As String) As UltraTreeColumnSet
            Dim columnSet As New UltraTreeColumnSet(Me.owningControl, key)
            Me.AddHelper(columnSet, True)
            Return columnSet
        End Function

        ''' <summary>
        ''' Inserts a UltraTreeColumnSet at the specified index.
        ''' </summary>
        ''' <param name="index">The index to insert the item at.</param>
        ''' <param name="columnSet">The UltraTreeColumnSet to insert.</param>
        Public Sub Insert(ByVal index As Integer, ByVal columnSet As UltraTreeColumnSet)
            Me.InsertHelper(index, columnSet, True)
        End Sub

        ''' <summary>
        ''' Removes a UltraTreeColumnSet from the collection.
        ''' </summary>
        ''' <param name="value">The UltraTreeColumnSet to remove.</param>
        Public Sub Remove(ByVal value As UltraTreeColumnSet)
            ' Detaching the handler first stops the removed set from raising ColumnSets changes
            ' through this collection afterwards.
            RemoveHandler value.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.InternalRemove(value)

            ' Unlike RemoveHelper, this path passes Nothing as the PropChangeInfo.
            Me.NotifyPropChange(PropertyIds.ColumnSets, Nothing)
        End Sub

        ''' <summary>
        ''' Removes a UltraTreeColumnSet from the collection.
        ''' </summary>
        ''' <param name="index">The index to remove the item at.</param>
        Public Sub RemoveAt(ByVal index As Integer)
            ' Looks the set up by index and reuses Remove, so it shares the same unhook, remove
            ' and notify steps.
            Me.Remove(Me(index))
        End Sub

        Public Sub Clear()

            ' Remove the sub items even if this collection isn't parented yet,
            ' because sets can be added before this collection gets wired in to
            ' the control after being disaplayed.
            '
            If Me.Count > 0 Then
                ' Walking from the last index down to 0 keeps the indices still to be visited
                ' valid as each item is removed, and notify is False so only one notification is
                ' raised at the end.
                For i As Integer = Me.Count - 1 To 0 Step -1
                    Me.RemoveHelper(Me(i), False)
                Next
            End If

            ' Raised even when the collection was already empty.
            Me.NotifyPropChange(PropertyIds.ColumnSets)
        End Sub



        Public Overrides Function ToString() As String
            ' The collection always shows as an empty string instead of its type name.
            Return String.Empty
        End Function

        ''' <summary>
        ''' Returns the enumerator for the collection
        ''' </summary>
        ''' <returns>Returns an enumerator for the collection</returns>
        Public Function GetEnumerator() As ColumnSetEnumerator

            Return New ColumnSetEnumerator(Me)
        End Function

        ''' <summary>
        ''' Enumerator implementation for the columns collection
        ''' </summary>
        Public Class ColumnSetEnumerator
            Inherits DisposableObjectEnumeratorBase

            ''' <summary>
            ''' Constructor.
            ''' </summary>
            Friend Sub New(ByVal columnSets As ColumnSetsCollection)
                MyBase.New(columnSets)
            End Sub

            ''' <summary>
            ''' Returns current element of the enumerator.
            ''' </summary>
            Public Shadows ReadOnly Property Current() As UltraTreeColumnSet
                Get
                    ' Casts the base enumerator's current object so callers of For Each get an
                    ' UltraTreeColumnSet without a cast of their own.
                    Return CType(DirectCast(Me, IEnumerator).Current, UltraTreeColumnSet)
                End Get
            End Property
        End Class

#End Region 'Public Methods

#Region "Friend Methods"


        ''' <summary>
        ''' Stores the control for sets added later and pushes it to every set already present,
        ''' which covers sets added while the collection had no owner.
        ''' </summary>
        Friend Sub InitControl(ByVal control As UltraTree)

            Me.owningControl = control

            Dim i As Integer

            For i = 0 To Me.Count - 1

                Dim columnSet As UltraTreeColumnSet = Me(i)

                columnSet.InitControl(control)

            Next i
        End Sub


        Friend Function AddHelper(ByVal columnSet As UltraTreeColumnSet, ByVal notify As Boolean) As Integer
            ' Appending is an insert at Count, so the new index is the old count: with 3 sets the
            ' new one goes to index 3 and 3 is returned.
            Me.InsertHelper(Me.Count, columnSet, notify)
            Return Me.Count - 1
        End Function

        Private Sub InsertHelper(ByVal index As Integer, ByVal columnSet As UltraTreeColumnSet, ByVal notify As Boolean)
            ' The set is in the list before its handler is attached and its control set, and the
            ' notification comes last, so listeners see the collection already holding a fully
            ' wired set.
            Me.InternalInsert(index, columnSet)
            AddHandler columnSet.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            columnSet.InitControl(Me.owningControl)

            If notify Then
                Me.NotifyPropChange(PropertyIds.ColumnSets)
            End If

        End Sub

        Private Sub RemoveHelper(ByVal columnSet As UltraTreeColumnSet, ByVal notify As Boolean)
            RemoveHandler columnSet.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.InternalRemove(columnSet)

            If notify Then
                Me.NotifyPropChange(PropertyIds.ColumnSets)
            End If
        End Sub

#End Region 'Friend Methods

#Region "Internal Methods"

        ''' <summary>
        ''' The collection is written out only when it has at least one set or a tag to save.
        ''' </summary>
        Friend Overloads Function ShouldSerialize() As Boolean

            Return Me.Count > 0 OrElse Me.ShouldSerializeTag()
        End Function
#End Region 'Internal Methods

#Region "Protected Methods"

        ''' <summary>
        ''' sub-object property change notification receiver.
        ''' </summary>
        ''' <param name="propChangeInfo">The PropChangeInfo object containing sub object notification data.</param>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
            ' notify the listeners
            '
            Me.NotifyPropChange(PropertyIds.ColumnSets, propChangeInfo)
        End Sub
#End Region 'Protected Methods

#Region "Private Methods"

        Private Sub System_Runtime_Serialization_IDeserializationCallback_OnDeserialization(ByVal sender As Object) Implements System.Runtime.Serialization.IDeserializationCallback.OnDeserialization

            ' Completes the wiring that the serialization constructor skipped: each set gets the
            ' current owning control and this collection's change handler, which nothing in that
            ' constructor sets.
            For i As Integer = 0 To Me.Count - 1
                Dim columnSet As UltraTreeColumnSet = Me(i)

                columnSet.InitControl(Me.owningControl)

                AddHandler columnSet.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Next


            ' Runs after every set is wired, so an override sees a fully connected collection.
            Me.OnDeserialization()
        End Sub

        ''' <summary>
        ''' Empty hook that derived collections can override to do their own work after
        ''' deserialization.
        ''' </summary>
        Protected Overridable Sub OnDeserialization()

        End Sub

#End Region 'Private Methods

#Region "Private Member Variables"

        Private owningControl As UltraTree = Nothing
        ''' <summary>
        ''' Starts at 5; deserialization can only raise it through the saved Count.
        ''' </summary>
        Private m_initialCapacity As Integer = 5
#End Region 'Private Member Variables

    End Class

End Namespace
