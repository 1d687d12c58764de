Option Strict On
Option Explicit On

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win.UltraWinExplorerBar
Imports System.Collections

Imports System
Imports System.Runtime.Serialization
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinExplorerBar

#Region "UltraExplorerBarGroupsCollection Class"

    ''' <summary>
    ''' Ordered, keyed collection of the bar's groups. Adds and removes raise the cancelable
    ''' GroupAdding and GroupRemoving events and keep each member group's prop-change handler
    ''' attached.
    ''' </summary>
    <Serializable()> _
    Public Class UltraExplorerBarGroupsCollection
        Inherits KeyedSubObjectsCollectionBase
        Implements IList, ISerializable

#Region "Member vars"

        Private _explorerBar As UltraExplorerBar = Nothing
        Private _initialCapacity As Integer = 10

#End Region

#Region "Constructor"

        ''' <summary>
        ''' The owner may be Nothing here. Initialize sets it later, and most paths check
        ''' ExplorerBar before raising events.
        ''' </summary>
        Public Sub New(ByVal explorerBar As UltraExplorerBar)
            Me._explorerBar = explorerBar
        End Sub

#End Region

#Region "Serialization"

        ''' <summary>
        ''' Hook for subclasses. It is called last from ISerializable_GetObjectData, after the
        ''' groups and Tag are written.
        ''' </summary>
        Protected Overridable Overloads Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)

        End Sub

#End Region

        ''' <summary>
        ''' Groups are restored in entry order straight into List, so no events are raised and no
        ''' prop-change handlers are attached. Initialize attaches them once the owning bar is
        ''' known.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            Dim entry As SerializationEntry
            Dim group As UltraExplorerBarGroup

            For Each entry In info
                If entry.ObjectType Is GetType(UltraExplorerBarGroup) OrElse entry.ObjectType.IsSubclassOf(GetType(UltraExplorerBarGroup)) Then
                    group = DirectCast(Utils.DeserializeProperty(entry, GetType(UltraExplorerBarGroup), Nothing), UltraExplorerBarGroup)

                    If Not group Is Nothing Then
                        Me.List.Add(group)
                    End If
                Else
                    Select Case entry.Name
                        Case "Count"

                            ' The saved Count only raises the starting capacity and never lowers
                            ' it below 10. For example, Count 25 gives 25, and Count 3 stays at
                            ' 10.
                            Me._initialCapacity = Math.Max(Me._initialCapacity, DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me._initialCapacity), Integer))
                            Exit Select
                        Case TagSerializationName
                            Me.DeserializeTag(entry)
                            Exit Select
                    End Select
                End If
            Next
        End Sub

        Private Sub ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
            ' Count is written first, then each group under its index as the name ("0", "1", ...),
            ' which the deserializing constructor recognizes by entry type.
            Utils.SerializeProperty(info, "Count", Me.Count)

            Dim i As Integer

            For i = 0 To Me.Count - 1
                Utils.SerializeProperty(info, i.ToString(), Me(i))
            Next

            Me.SerializeTag(info)

            Me.GetObjectData(info, context)
        End Sub

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Protected Overrides Overloads ReadOnly Property InitialCapacity() As Integer
            Get
                Return Me._initialCapacity
            End Get
        End Property

        ''' <summary>
        ''' Keys must be unique, but empty keys are allowed, so Add() with no key can be called any
        ''' number of times.
        ''' </summary>
        Public Overrides Overloads ReadOnly Property AllowDuplicateKeys() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides Overloads ReadOnly Property AllowEmptyKeys() As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property ExplorerBar() As UltraExplorerBar
            Get
                Return Me._explorerBar
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As UltraExplorerBarGroup
            Get
                ' Returns Nothing rather than throwing if the stored object is not a group.
                Return TryCast(Me.GetItem(index), UltraExplorerBarGroup)
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(ByVal key As String) As UltraExplorerBarGroup
            Get
                Return TryCast(Me.GetItem(key), UltraExplorerBarGroup)
            End Get
        End Property

        Public Overloads Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Function Add() As UltraExplorerBarGroup
            Return Me.Add(String.Empty)
        End Function

        Public Function Add(ByVal group As UltraExplorerBarGroup) As Integer
            If group Is Nothing Then Throw New ArgumentException(SR.GetString("LE_V2_Exception_6"))
            Return Me.AddHelper(group)
        End Function

        ''' <summary>
        ''' Returns Nothing when a GroupAdding handler cancels the add.
        ''' </summary>
        Public Function Add(ByVal key As String) As UltraExplorerBarGroup
            Dim group As New UltraExplorerBarGroup(key)
            Dim result As Integer = Me.AddHelper(group)

            If result > -1 Then
                Return group
            End If

            Return Nothing
        End Function

        Public Function Add(ByVal key As String, ByVal text As String) As UltraExplorerBarGroup
            Dim group As New UltraExplorerBarGroup(key)

            group.Text = text

            Dim result As Integer = Me.AddHelper(group)

            If result > -1 Then
                Return group
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Null entries are skipped silently. Each group is added separately, so a cancel affects
        ''' only that group.
        ''' </summary>
        Public Sub AddRange(ByVal groups As UltraExplorerBarGroup())
            Dim group As UltraExplorerBarGroup

            For Each group In groups
                If Not group Is Nothing Then
                    Me.AddHelper(group)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns the new index, or -1 if cancelled. Events are suppressed while the group
        ''' IsBeingRepositioned, so a drag or reorder that removes and re-adds a group is not
        ''' reported as a new group.
        ''' </summary>
        Friend Function AddHelper(ByVal group As UltraExplorerBarGroup) As Integer
            Dim e As New CancelableGroupEventArgs(group, False)


            If Not Me.ExplorerBar Is Nothing AndAlso Not group Is Nothing AndAlso Not group.IsBeingRepositioned Then
                Me.ExplorerBar.FireEvent(UltraExplorerBarEventIds.GroupAdding, e)
            End If


            If Not e.Cancel Then
                Dim result As Integer = Me.InternalAdd(group)

                If Not Me.ExplorerBar Is Nothing AndAlso Not group Is Nothing AndAlso Not group.IsBeingRepositioned Then
                    Me.ExplorerBar.FireEvent(UltraExplorerBarEventIds.GroupAdded, New GroupEventArgs(group))
                End If

                ' handle the propchange notifications for the group
                AddHandler group.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                ' The handler is attached only on a successful add, matching the RemoveHandler in
                ' RemoveHelper and Clear, so a group holds one handler while it is a member.
                Me.NotifyPropChange(PropertyIds.Groups)
                Return result
            End If

            Return -1
        End Function

        Public Sub Clear()
            ' loop thru all groups and detach their controls
            '
            Dim group As UltraExplorerBarGroup

            For Each group In Me
                ' If the group is being cleared by the user (i.e. UI is not being initialized
                ' or deserialized), then destroy the group's container control; otherwise
                ' just detach it.
                ' 
                If Not Me.ExplorerBar Is Nothing Then
                    If Not Me.ExplorerBar.IsInitializing AndAlso Not Me.ExplorerBar.IsDeserializing Then
                        group.DestroyContainerControl()
                    Else
                        group.DetachContainerControl()
                    End If
                End If

                'end group's propchange sub
                RemoveHandler group.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Next

            ' Set the explorerBar.ActiveItem to null as per the design document.
            '
            If Not Me._explorerBar Is Nothing Then
                Me._explorerBar.ActiveItem = Nothing

                ' Also set the explorerBar.ActiveGroup to null.
                '
                Me._explorerBar.ActiveGroup = Nothing

                ' explorerBar.SelectedGroup should be set to null when Clear is called on the 
                ' explorer bar's groups collection.
                '
                Me._explorerBar.InternalSetSelectedGroup(Nothing)
            End If

            ' call to base class to actually clear list
            Me.InternalClear()
            Me.NotifyPropChange(PropertyIds.Groups)
        End Sub

        ''' <summary>
        ''' Only acts when the current style supports expandable groups. Each change goes through
        ''' the Expanded property, so per-group notifications still fire.
        ''' </summary>
        Public Sub CollapseAll()
            If Not (Me.ExplorerBar Is Nothing) AndAlso Me.ExplorerBar.CurrentStyleSupportsExpandableGroups Then
                Dim group As UltraExplorerBarGroup
                For Each group In Me
                    If group.Expanded Then
                        group.Expanded = False
                    End If
                Next
            End If
        End Sub

        Public Sub ExpandAll()
            ' Only acts in the explorer bar style.
            If Not (Me.ExplorerBar Is Nothing) AndAlso Me.ExplorerBar.IsExplorerBarStyle Then
                Dim group As UltraExplorerBarGroup
                For Each group In Me
                    If Not group.Expanded Then
                        group.Expanded = True
                    End If
                Next
            End If
        End Sub

        Public Function GetEnumerator() As UltraExplorerBarGroupEnumerator
            Return New UltraExplorerBarGroupEnumerator(Me)
        End Function

#Region "UltraExplorerBarGroupEnumerator Class"

        ''' <summary>
        ''' Typed enumerator, so For Each over the collection yields UltraExplorerBarGroup without
        ''' casts.
        ''' </summary>
        Public Class UltraExplorerBarGroupEnumerator
            Inherits DisposableObjectEnumeratorBase

            Public Sub New(ByVal groups As UltraExplorerBarGroupsCollection)
                MyBase.New(groups)
            End Sub

            Public ReadOnly Property Current() As UltraExplorerBarGroup
                Get
                    Return CType(DirectCast(Me, IEnumerator).Current, UltraExplorerBarGroup)
                End Get
            End Property
        End Class

#End Region

        Public Overloads Function Insert(ByVal index As Integer) As UltraExplorerBarGroup
            Dim group As New UltraExplorerBarGroup()

            'let insert handle verifications
            index = Me.InsertHelper(group, index)

            If index > -1 Then
                Return group
            End If

            Return Nothing
        End Function

        Public Overloads Function Insert(ByVal index As Integer, ByVal key As String) As UltraExplorerBarGroup
            Dim group As New UltraExplorerBarGroup(key)

            'let insert handle verifications
            index = Me.InsertHelper(group, index)

            If index > -1 Then
                Return group
            End If

            Return Nothing
        End Function

        Public Overloads Function Insert(ByVal index As Integer, ByVal key As String, ByVal text As String) As UltraExplorerBarGroup
            Dim group As New UltraExplorerBarGroup(key)

            group.Text = text

            'let insert handle verifications
            index = Me.InsertHelper(group, index)

            If index > -1 Then
                Return group
            End If

            Return Nothing
        End Function

        Public Overloads Sub Insert(ByVal index As Integer, ByVal group As UltraExplorerBarGroup)
            If group Is Nothing Then Throw New ArgumentException(SR.GetString("LE_V2_Exception_7"))
            Me.InsertHelper(group, index)
        End Sub

        ''' <summary>
        ''' Returns the requested index, or -1 if GroupAdding was cancelled. Unlike AddHelper, there
        ''' is no IsBeingRepositioned check, so GroupAdding fires here whenever there is an owning bar.
        ''' </summary>
        Friend Function InsertHelper(ByVal group As UltraExplorerBarGroup, ByVal index As Integer) As Integer
            'We need to ability to cancel events so we can add a flag to the 
            'CancelableGroupEventArgs to let us know that the call is from Add or Insert
            'method. Fire the cancelable event and expect the user to cancel the Add or 
            'Insert call.
            Dim e As New CancelableGroupEventArgs(group, False)

            If Not Me.ExplorerBar Is Nothing Then Me.ExplorerBar.FireEvent(UltraExplorerBarEventIds.GroupAdding, e)

            If Not e.Cancel Then
                Me.InternalInsert(index, group)

                ' handle the propchange notifications for the group
                AddHandler group.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                Me.NotifyPropChange(PropertyIds.Groups)
                Return index
            End If
            Return -1
        End Function

        ' Added InternalReorder for reordering the groups.
        '
        Friend Function InternalReorder(ByVal newPositions() As Integer, ByVal updateDisplay As Boolean) As Boolean
            ' newPositions(i) is the current index of the group that should end up at position i,
            ' and it must be a permutation of 0..Count-1. For example, {2, 0, 1} on A, B, C gives
            ' C, A, B. A length mismatch returns False with nothing changed.
            If newPositions.Length <> Me.Count Then
                Return False
            End If

            Dim i As Integer

            Dim unchanged As Boolean = False

            ' unchanged becomes True as soon as any position differs. If none differs, including
            ' the empty case, the method returns True without touching the list, so the Do loop
            ' below never runs with Count 0.
            For i = 0 To newPositions.Length - 1
                If newPositions(i) <> i Then
                    unchanged = True
                    Exit For
                End If
            Next

            If Not unchanged Then
                Return True
            End If

            'get a temp arraylist
            Dim groupsList As New ArrayList(Me.Count)

            ' Added rather than inserted because the outlook bar view limits the number of
            ' visible groups and thus we need to stack the groups
            ' at the beginning of the line up list to display them at the bottom
            Dim index As Integer = 0
            Dim count As Integer = Me.Count

            ' Every group is moved out with raw Internal* calls, so no Adding or Removing events
            ' fire, prop-change handlers stay attached, and no Groups notification is sent.
            Do
                ' We need to remove the group from the collection since we may have to 
                ' display it at the bottom of the collection 
                groupsList.Add(Me(0))
                Me.InternalRemoveAt(0)
                count = count - 1
            Loop While count > 0

            For index = 0 To newPositions.Length - 1
                ' A repeated value would add the same group twice and drop another, hence the
                ' permutation rule.
                Me.InternalAdd(CType(groupsList(newPositions(index)), UltraExplorerBarGroup))
            Next

            If updateDisplay Then
                ' Calling the layout elements to be dirty will result in a repaint
                ' 
                Me.ExplorerBar.VisibleGroupsManager.GroupPositionsDirty = True
                Me.ExplorerBar.VisibleGroupsManager.VisibleGroupsDirty = True
                Me.ExplorerBar.UIElement.DirtyChildElements(True)
            End If

            Return True
        End Function

        Public Sub Remove(ByVal group As UltraExplorerBarGroup)
            If group Is Nothing Then Throw New ArgumentException(SR.GetString("LE_V2_Exception_8"))
            Me.RemoveHelper(group)
        End Sub

        Public Sub RemoveAt(ByVal index As Integer)
            If index < 0 OrElse index > (Me.Count - 1) Then Throw New ArgumentException(SR.GetString("LE_V2_Exception_9"))
            Dim group As UltraExplorerBarGroup = TryCast(Me.GetItem(index), UltraExplorerBarGroup)

            If group Is Nothing Then Throw New ArgumentException(SR.GetString("LE_V2_Exception_10"))

            Me.RemoveHelper(group)
        End Sub

        Friend Sub RemoveHelper(ByVal group As UltraExplorerBarGroup)
            ' Captured before removal, because the group's Index no longer points at this slot
            ' afterwards. It is used below to choose the next selected group.
            Dim index As Integer = group.Index

            'Save the selection state of group before the removal because the group's
            'Selected flag is automatically reset upon removal of the group.
            '
            Dim isGroupSelected As Boolean = group.Selected

            'We need to ability to cancel events so we can add a flag to the 
            'CancelableGroupEventArgs to let us know that the call is from Remove 
            'method. Fire the cancelable event and expect the user to cancel the 
            'Remove call.
            Dim e As New CancelableGroupEventArgs(group, False)

            ' Repositioning suppresses both GroupRemoving and GroupRemoved, mirroring AddHelper.
            If Not group Is Nothing AndAlso Not group.IsBeingRepositioned Then
                Me.ExplorerBar.FireEvent(UltraExplorerBarEventIds.GroupRemoving, e)
            End If

            If Not e.Cancel Then
                Dim destroyControl As Boolean = False

                ' If a group is being dragged, then don't destroy its container control. When reordering
                ' the group back to it's original position, we want to reuse its container control.
                ' 
                ' --------------------------------------------------------
                If Not (Me.ExplorerBar Is Nothing) AndAlso _
                    Me.ExplorerBar.IsGroupDragging AndAlso Me.ExplorerBar.GroupDragDropInfo.DragGroup Is group Then
                    destroyControl = True
                End If
                ' --------------------------------------------------------

                ' destroy the contained control from the created control container
                If Not destroyControl Then
                    group.DestroyContainerControl()
                End If

                ' The group is taken out of the list before being deactivated and before
                ' GroupRemoved fires, so handlers see the collection without it.
                Me.InternalRemove(group)

                ' In case the group that's being removed is the active group then deactivate it.
                ' 
                If group.Active Then
                    group.Active = False
                End If

                'if the selected group is the one that is being
                'removed, then set the selectedGroup to null
                If Me.ExplorerBar.SelectedGroup Is group Then
                    Me.ExplorerBar.InternalClearSelectedGroup()
                End If

                'Fire the event after the group has been removed.
                If Not group Is Nothing AndAlso Not group.IsBeingRepositioned Then
                    Me.ExplorerBar.FireEvent(UltraExplorerBarEventIds.GroupRemoved, New GroupEventArgs(group))
                End If

                ' Setting the ActiveGroup to nothing, if the removed group is active.           
                If Me._explorerBar.ActiveGroup Is group AndAlso Not group.IsBeingRepositioned Then
                    ' Use property so notifications occur
                    Me._explorerBar.ActiveGroup = Nothing
                End If

                ' handle the propchange notifications for the group
                RemoveHandler group.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                Me.NotifyPropChange(PropertyIds.Groups)

                'If the group being removed was the selected group then, for the "ListBar"
                'and "Toolbox" view styles of the explorer bar, select the previous group
                '(or the first group) if one exists, otherwise clear the selection.
                If isGroupSelected AndAlso Not Me.ExplorerBar.isInDragOperation AndAlso (Me.ExplorerBar.IsListbarStyle OrElse Me.ExplorerBar.IsToolboxStyle) Then
                    ' Selection falls back to the previous group. For example, removing the
                    ' selected group at index 2 selects the new index 1, and removing index 0
                    ' selects the new first group.
                    If Me.Count > 0 Then

                        ' Dirty the visible groups so group(with index - 1) is got from the
                        ' visiable groups collection.
                        '
                        Me.ExplorerBar.VisibleGroupsManager.VisibleGroupsDirty = True

                        If index > 0 Then
                            Me.ExplorerBar.SelectedGroup = Me(index - 1)
                        Else
                            Me.ExplorerBar.SelectedGroup = Me(0)
                        End If

                        If Not Me.ExplorerBar.SelectedGroup Is Nothing Then
                            Me.ExplorerBar.SelectedGroup.VisibleItemsManager.VisibleItemsDirty = True
                        End If
                    Else
                        Me._explorerBar.InternalSetSelectedGroup(Nothing)
                    End If
                End If
            End If
        End Sub

        Friend Sub Initialize(ByVal explorerBar As UltraExplorerBar)
            Me._explorerBar = explorerBar

            ' Initialize the group with it's explorer parent
            ' 
            Dim group As UltraExplorerBarGroup
            For Each group In Me
                group.Initialize(Me)

                ' We have to add the changehandler back after deserialization.
                AddHandler group.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Next
        End Sub

        ''' <summary>
        ''' newIndex is applied after the group is removed, so it refers to the shortened list. For
        ''' example, moving A to 2 in A, B, C gives B, C, A. No add or remove events fire.
        ''' </summary>
        Friend Sub ChangeIndexOf(ByVal group As UltraExplorerBarGroup, ByVal newIndex As Integer)
            ' see if the group is in this collection
            Dim oldIndex As Integer = MyBase.IndexOf(group)
            If group Is Nothing OrElse oldIndex = -1 Then
                Throw New ArgumentException("Can't reposition group - group not in collection!")
            End If

            'make sure we have a valid index
            If newIndex < 0 Then
                Throw New ArgumentException("Can't reposition group - invalid index specified")
            End If

            ' Exit if there is only one group
            '
            If Me.Count = 1 Then Exit Sub

            If newIndex >= Me.Count Then
                Throw New ArgumentException("Can't reposition group - invalid index specified")
            End If

            ' if it didn't move don't do anything
            If oldIndex <> newIndex Then
                Me.InternalRemoveAt(oldIndex)
                Me.InternalInsert(newIndex, group)
            End If

            Me.NotifyPropChange(PropertyIds.Groups)
        End Sub

        Friend Sub DirtyCachedHeaderHeights()
            Dim i As Integer

            For i = 0 To Me.Count - 1
                Me(i).DirtyCachedHeaderHeight()
            Next
        End Sub

        ''' <summary>
        ''' Property changes from member groups are reported as a Groups change, carrying the
        ''' original change info.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
            Me.NotifyPropChange(PropertyIds.Groups, propChangeInfo)
        End Sub

#Region "IList Interface Implementation"

#Region "IList Members"

        ' Added override for IList.Add where the value is UltraExplorerBarGroup.
        '
        Private Function IList_Add(ByVal value As Object) As Integer Implements IList.Add
            If value Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_6"))
            End If

            Dim group As UltraExplorerBarGroup = TryCast(value, UltraExplorerBarGroup)

            If group Is Nothing Then
                Throw New ArgumentException(SR.GetString("LER_Exception_1", value.GetType().Name))
            End If

            ' Routed through Add, so IList callers get the same events and handler wiring.
            Return Me.Add(group)
        End Function

        Private Sub IList_Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
            If value Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_7"))
            End If

            Dim group As UltraExplorerBarGroup = TryCast(value, UltraExplorerBarGroup)

            If group Is Nothing Then
                Throw New ArgumentException(SR.GetString("LER_Exception_2", value.GetType().Name))
            End If

            Me.InsertHelper(group, index)
        End Sub

        Private ReadOnly Property IList_IsFixedSize() As Boolean Implements IList.IsFixedSize
            Get
                Return False
            End Get
        End Property

        Private Sub IList_Remove(ByVal value As Object) Implements IList.Remove
            If value Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_8"))
            End If

            Dim group As UltraExplorerBarGroup = TryCast(value, UltraExplorerBarGroup)

            If group Is Nothing Then
                Throw New ArgumentException(SR.GetString("LER_Exception_3", value.GetType().Name))
            End If

            Me.Remove(group)
        End Sub

        Private Property IList_Item(ByVal index As Integer) As Object Implements IList.Item
            Get
                Return Me.GetItem(index)
            End Get
            Set(ByVal Value As Object)
                ' Groups cannot be replaced by index; Remove and Insert are the supported
                ' operations.
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_11"))
            End Set
        End Property
#End Region

#End Region

    End Class

#End Region

End Namespace
