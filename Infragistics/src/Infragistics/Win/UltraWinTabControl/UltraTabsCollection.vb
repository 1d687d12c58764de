#Region "Imports statements"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports System.Collections
Imports Infragistics.Win.UltraWinTabs
Imports Infragistics.Win
#End Region

Namespace Infragistics.Win.UltraWinTabControl
	''' <summary>
	''' <see cref="UltraTab"/> collection.
	''' </summary>
    <ListBindable(False), Editor(GetType(Infragistics.Win.UltraWinTabControl.Design.UltraTabsCollectionUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Class UltraTabsCollection
        Inherits Infragistics.Shared.KeyedSubObjectsCollectionBase
        Implements IList, ICollection, IEnumerable

#Region "Private Variables"

        Private owningControl As UltraTabControlBase = Nothing

        Private _initialCapacity As Integer = 20

        Private _visibleTabsCount As Integer = 0

        Private removingTab As UltraTab = Nothing

#End Region

        ''' <summary>
        ''' Hashtable key that pairs a bound list item with its index. Equality and hash use only
        ''' comparisionListObject, so a probe holder built with any index finds the entry stored for
        ''' the same object. listIndex is only payload.
        ''' </summary>
        Private Class ListObjectHolder
            Friend listIndex As Integer = -1
            Friend listObject As Object = Nothing
            Friend comparisionListObject As Object = Nothing

            Friend Sub New(ByVal listObject As Object, _
                                            ByVal comparisionListObject As Object, _
                                            ByVal listIndex As Integer)
                Me.listIndex = listIndex
                Me.listObject = listObject
                Me.comparisionListObject = comparisionListObject
            End Sub

            ''' <summary>
            ''' Hash and equality depend on comparisionListObject alone. SyncTabOrder never builds a
            ''' holder whose comparison object is Nothing.
            ''' </summary>
            Public Overrides Function GetHashCode() As Integer
                Return Me.comparisionListObject.GetHashCode()
            End Function

            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Dim other As ListObjectHolder = TryCast(o, ListObjectHolder)
                If other Is Nothing Then
                    Return False
                Else
                    ' Reference identity. Two distinct objects that are equal by value count as
                    ' different rows.
                    Return other.comparisionListObject Is Me.comparisionListObject
                End If
            End Function

        End Class

#Region "Constructors"

        Friend Sub New(ByVal initialCapacity As Integer)
            Me._initialCapacity = initialCapacity
        End Sub

        Friend Sub New(ByVal owningControl As UltraTabControlBase)
            Me.owningControl = owningControl
        End Sub

        Friend Sub New(ByVal owningControl As UltraTabControlBase, ByVal keys As String())
            Me.owningControl = owningControl

            For i As Integer = 0 To keys.Length - 1
                Me.Add(keys(i))
            Next
        End Sub

#End Region 'Constructors

        ''' <summary>
        ''' Enumerator to support iteration of collection in 'foreach' statements.
        ''' </summary>
        Public Class TabEnumerator
            Inherits Infragistics.Shared.DisposableObjectEnumeratorBase


            Friend Sub New(ByVal tabs As UltraTabsCollection)
                MyBase.New(tabs)
            End Sub

            Public Shadows ReadOnly Property Current() As UltraTab
                Get
                    Return CType(CType(Me, IEnumerator).Current, UltraTab)
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Returns an enumerator over the tabs in the collection.
        ''' </summary>
        Public Shadows Function GetEnumerator() As UltraTabsCollection.TabEnumerator
            Return New UltraTabsCollection.TabEnumerator(Me)
        End Function

        ''' <summary>
        ''' Finds all tabs that do not need to be modified and stores them in their VisibleOrderSerializer property.
        ''' </summary>
        Friend Sub CacheVisibleIndices()
            Dim tabCount As Integer = Me.Count
            For i As Integer = 0 To tabCount - 1
                Dim tab As UltraTab = TryCast(Me.GetItem(i), UltraTab)

                If tab IsNot Nothing Then
                    If tab.VisibleOrderSerializer Is Nothing Then
                        tab.CacheVisibleIndex()
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Clears the VisibleOrderSerializer property on all tabs.
        ''' </summary>
        Friend Sub ClearVisibleOrderSerializers()
            Dim tabCount As Integer = Me.CountInternal
            For i As Integer = 0 To tabCount - 1
                If Me.List(i) IsNot Nothing Then
                    DirectCast(Me.List(i), UltraTab).VisibleOrderSerializer = Nothing
                End If
            Next
        End Sub

        Public Overrides Function GetItem(ByVal index As Integer) As Object
            ' make sure we have the capacity to contain all the tabs
            Me.EnsureInternalListCapacity(index + 1)

            Return Me.InternalGetTab(index)
        End Function

        ''' <summary>
        ''' Dirties the tab layout according to which property changed and keeps _visibleTabsCount
        ''' in step with Visible changes. Every change, from a tab or not, is passed on as a Tabs
        ''' change.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
            Dim tab As UltraTab = TryCast(propChangeInfo.Source, UltraTab)

            If tab IsNot Nothing Then
                Select Case CType(propChangeInfo.PropId, UltraTabControlPropertyId)
                    Case UltraTabControlPropertyId.Appearance
                        ' Only an image change inside an appearance sets the last DirtyTabItem
                        ' flag. Other appearance changes leave it False.
                        If propChangeInfo.Trigger IsNot Nothing AndAlso _
                            TypeOf propChangeInfo.Trigger.Source Is AppearanceBase AndAlso _
                            AppearancePropIds.Image.Equals(propChangeInfo.Trigger.PropId) Then
                            Me.TabControl.TabManager.DirtyTabItem(tab, True, False, True)
                        Else
                            Me.TabControl.TabManager.DirtyTabItem(tab, True, False, False)
                        End If

                    Case UltraTabControlPropertyId.Enabled
                        Me.TabControl.TabManager.DirtyTabItem(tab, True, False, False)

                    Case UltraTabControlPropertyId.FixedWidth
                        Me.TabControl.TabManager.DirtyTabItem(tab, True, True, True)

                    Case UltraTabControlPropertyId.Text
                        Me.TabControl.TabManager.DirtyTabItem(tab, True, True, False)

                    Case UltraTabControlPropertyId.Visible
                        ' Each Visible notification moves the counter by one, and the counter
                        ' never drops below zero.
                        If tab.Visible Then
                            Me._visibleTabsCount += 1
                        ElseIf Me._visibleTabsCount > 0 Then
                            Me._visibleTabsCount -= 1
                        End If

                        Me.TabControl.TabManager.Dirty(True, True, False)
                End Select
            End If

            Me.NotifyPropChange(UltraTabControlPropertyId.Tabs, propChangeInfo)
        End Sub

#Region "Add/Insert"

        ''' <summary>
        ''' Adds an item to the collection. 
        ''' </summary>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <exception cref="System.NotSupportedException">Collection is read-only.</exception>
        Public Function Add(ByVal value As Object) As Integer Implements IList.Add
            ' In design mode, outside a batch update, the designer is told the control is changing
            ' before the tab goes in. InvalidOperationException and NullReferenceException from
            ' the service are swallowed so the add still goes ahead.
            If Not Me.TabControl Is Nothing AndAlso Me.TabControl.IsDesignMode AndAlso Not Me.TabControl.IsUpdating Then
                Dim site As ISite = TabControl.Site
                If Not site Is Nothing Then
                    Dim cs As IComponentChangeService = TryCast(site.GetService(GetType(IComponentChangeService)), IComponentChangeService)
                    If Not cs Is Nothing Then
                        Try
                            cs.OnComponentChanging(TabControl, Nothing)
                            cs.OnComponentChanged(TabControl, Nothing, Nothing, Nothing)

                        Catch ex As InvalidOperationException
                        Catch ex As NullReferenceException
                        End Try
                    End If
                End If
            End If

            Dim tab As UltraTab = TryCast(value, UltraTab)
            ' Captured before GetTabFromObject, which sets TabControl on an unowned tab. After
            ' that call, new tabs could no longer be told apart from tabs that already belonged to
            ' the control.
            Dim hadOwningControl As Boolean = (tab IsNot Nothing AndAlso tab.TabControl IsNot Nothing)
            tab = Me.GetTabFromObject(value)

            If tab Is Nothing Then
                Return -1
            End If

            Dim index As Integer = Me.AddTabHelper(tab)

            ' Default text is given only to tabs that arrived without a control, and only once the
            ' design-time control is initialized.
            If Not hadOwningControl AndAlso Me.owningControl IsNot Nothing AndAlso Me.owningControl.IsDesignMode AndAlso Me.owningControl.Initialized Then
                If tab.Text Is Nothing OrElse tab.Text.Length = 0 Then
                    tab.Text = Me.owningControl.GetNewTabText()
                End If

                Dim temp As System.Drawing.Size = tab.TabPage.Size
            End If

            Return index
        End Function

        ''' <summary>
        ''' Creates and adds a new <see cref="UltraTab"/> to the collection.
        ''' </summary>
        ''' <returns></returns>
        ''' <exception cref="System.InvalidCastException">Cannot create new instance of UltraTab.</exception>
        Public Function Add() As UltraTab
            Return Add("", "")
        End Function

        ''' <summary>
        ''' Creates and adds a new <see cref="UltraTab"/> to the collection.
        ''' </summary>
        ''' <param name="key">Key</param>
        ''' <returns></returns>
        ''' <exception cref="System.ArgumentException">key must be unique</exception>
        Public Function Add(ByVal key As String) As UltraTab
            Return Add(key, "")
        End Function

        ''' <summary>
        ''' Creates and adds a new <see cref="UltraTab"/> to the collection.
        ''' </summary>
        ''' <param name="key">Key</param>
        ''' <param name="text">Tab's text</param>
        ''' <returns></returns>
        ''' <exception cref="System.NotSupportedException">Collection is read-only.</exception>
        ''' <exception cref="System.ArgumentException">key must be unique</exception>        
        Public Function Add(ByVal key As String, ByVal text As String) As UltraTab

            If Me.IsReadOnly Then
                Throw New System.NotSupportedException()
            End If

            Dim tab As UltraTab

            ' A Nothing or empty key creates an unkeyed tab. A non-empty key must be unique, or
            ' ValidateKeyDoesNotExist throws before any tab is created.
            If key IsNot Nothing AndAlso key.Length > 0 Then
                Me.ValidateKeyDoesNotExist(key)
                tab = New UltraTab(Me.owningControl, key)
            Else
                tab = New UltraTab(Me.owningControl)
            End If

            If text IsNot Nothing AndAlso text.Length > 0 Then
                tab.Text = text
            End If

            Me.AddTabHelper(tab)

            ' The first tab added to an empty collection becomes selected, unless the control is
            ' converting to the inbox tab.
            If 1 = Me.Count AndAlso Me.owningControl.SelectedTab Is Nothing Then
                ' Only select the tab if we are not going to convert to the inbox tab.
                If Not Me.owningControl.ConvertingInboxTab Then
                    tab.Selected = True
                End If
            End If

            Return tab
        End Function


        ''' <summary>
        ''' Adds a range of tabs to this collection.
        ''' </summary>
        ''' <param name="tabs">Array of tabs to be added to this collection.</param>        
        Public Sub AddRange(ByVal tabs() As UltraTab)

            If Me.IsReadOnly Then
                Throw New System.NotSupportedException()
            End If

            ' Each tab goes through Add(Object), so design-time notification and ownership checks
            ' apply one tab at a time. A throw partway through leaves the earlier tabs added.
            For i As Integer = 0 To tabs.Length - 1
                Me.Add(CObj(tabs(i)))
            Next

        End Sub

        ''' <summary>
        ''' Inserts a tab into the collection at the specified index.
        ''' </summary>
        ''' <param name="index">The zero-based index where the value should be inserted.</param>
        ''' <exception cref="ArgumentOutOfRangeException">Index is less than zero or greater than Count.</exception>
        ''' <returns></returns>
        Public Function Insert(ByVal index As Integer) As UltraTab
            Return Me.Insert(index, "", "")
        End Function

        ''' <summary>
        ''' Inserts a tab into the collection at the specified index.
        ''' </summary>
        ''' <param name="index">The zero-based index where the value should be inserted.</param>
        ''' <param name="key">The key to be associated with the specified value.</param>
        ''' <exception cref="ArgumentOutOfRangeException">Index is less than zero or greater than Count.</exception>
        ''' <returns></returns>
        Public Function Insert(ByVal index As Integer, ByVal key As String) As UltraTab
            Return Me.Insert(index, key, "")
        End Function

        ''' <summary>
        ''' Inserts a tab into the collection at the specified index.
        ''' </summary>
        ''' <param name="index">The zero-based index where the value should be inserted.</param>
        ''' <param name="key">The key to be associated with the specified value.</param>
        ''' <param name="text">Tab's text.</param>
        ''' <exception cref="System.ArgumentException">key must be unique</exception>
        ''' <exception cref="System.ArgumentOutOfRangeException">Index is less than zero or greater than Count.</exception>
        ''' <returns></returns>
        Public Function Insert(ByVal index As Integer, ByVal key As String, ByVal text As String) As UltraTab

            Dim tab As UltraTab

            If key IsNot Nothing AndAlso key.Length > 0 Then
                Me.ValidateKeyDoesNotExist(key)
                tab = New UltraTab(Me.owningControl, key)
            Else
                tab = New UltraTab(Me.owningControl)
            End If

            If text IsNot Nothing AndAlso text.Length > 0 Then
                tab.Text = text
            End If

            Me.InsertTabHelper(index, tab)

            ' Same first-tab selection as Add, without the inbox-tab check.
            If 1 = Me.Count AndAlso Me.owningControl.SelectedTab Is Nothing Then
                tab.Selected = True
            End If

            Return tab
        End Function

        ''' <summary>
        ''' Common code for adding a tab to the list in an active way.
        ''' </summary>
        ''' <param name="tab">UltraTab to add</param>
        ''' <returns></returns>
        Private Function AddTabHelper(ByVal tab As UltraTab) As Integer

            If Me.IsReadOnly Then
                Throw New System.NotSupportedException()
            End If

            AddHandler tab.SubObjectPropChanged, Me.SubObjectPropChangeHandler

            Dim index As Integer = Me.InternalAdd(tab)

            ' Counts only tabs visible at add time. Later changes are tracked in
            ' OnSubObjectPropChanged.
            If tab.Visible Then
                Me._visibleTabsCount += 1
                Me.TabControl.TabManager.Dirty(True, True, False)
            End If

            ' add to visible Tabs list.
            Me.owningControl.VisibleTabsWrapper.Add(tab)

            If Not Me.owningControl Is Nothing Then
                tab.InitControl(Me.owningControl)
            End If

            ' send out a property change notification
            Me.NotifyPropChange(UltraTabControlPropertyId.Tabs)

            Return index
        End Function

        ''' <summary>
        ''' Common code for accessing tabs from the list.
        ''' </summary>
        ''' <param name="index"></param>
        ''' <returns></returns>
        Private Function InternalGetTab(ByVal index As Integer) As UltraTab
            Dim tab As UltraTab = TryCast(Me.List(index), UltraTab)

            If tab Is Nothing AndAlso Not Me.TabStripControl Is Nothing Then
                tab = New UltraTab(TryCast(Me.owningControl, UltraTabStripControl), index)
                ' Set the list object before raising TabDataInitialized, so that
                ' the tab is fully set up when the event is handled.
                tab.InternalSetListObject(Me.TabStripControl.List(index))
                Me.TabControl.RaiseEvent(UltraTabControlEventId.TabDataInitialized, New TabDataInitializedEventArgs(tab, False))

                AddHandler tab.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                If tab.Visible Then
                    Me._visibleTabsCount += 1
                End If

                Me.List(index) = tab
            End If

            Return tab
        End Function

        ''' <summary>
        ''' Bound mode only. Grows List with Nothing placeholders up to capacity, and never past the
        ''' bound list's count. InternalGetTab fills the placeholders lazily. The same placeholders
        ''' go into VisibleTabs so both lists stay the same length. Example: List.Count 5, capacity
        ''' 8 and bound count 10 append 3 placeholders. A capacity above 10 adds nothing.
        ''' </summary>
        Friend Sub EnsureInternalListCapacity(ByVal capacity As Integer)
            If IsBound Then
                Dim boundList As System.Collections.IList = Me.DataList

                If boundList Is Nothing Then
                    Dim emptyList As New ArrayList()

                    ' This block can be used to detect breaking bugs.
                    Dim o As Object = emptyList(capacity - 1)
                End If

                If capacity > Me.List.Count AndAlso capacity <= boundList.Count Then
                    ' VB array bounds are inclusive, so the upper bound capacity - List.Count - 1
                    ' gives exactly capacity - List.Count elements.
                    Dim arr(capacity - Me.List.Count - 1) As Object
                    Me.List.AddRange(arr)

                    Me.TabControl.VisibleTabs.AddRangeInternal(arr)
                End If
            End If
        End Sub

#End Region 'Add/Insert

#Region "Clear/Remove"

        ''' <summary>
        ''' Clears the collection.
        ''' </summary>
        ''' <exception cref="System.NotSupportedException">Collection is read-only.</exception>
        Public Sub Clear() Implements IList.Clear
            If Me.IsReadOnly Then
                Throw New System.NotSupportedException()
            End If
            Me.ClearData()
        End Sub

        ''' <summary>
        ''' Unhooks and notifies each tab, and destroys tab pages only at run time, so the designer
        ''' keeps them. Then it empties List and VisibleTabs and zeroes the visible count. An empty
        ''' list returns without a notification.
        ''' </summary>
        Friend Sub ClearData()
            Dim listCount As Integer = Me.List.Count
            If listCount < 1 Then
                Return
            End If

            Dim i As Integer
            For i = 0 To listCount - 1

                If Not Me.List(i) Is Nothing Then
                    RemoveHandler CType(Me.List(i), UltraTab).SubObjectPropChanged, Me.SubObjectPropChangeHandler

                    If (Not Me.owningControl.IsDesignMode) Then
                        CType(Me.List(i), UltraTab).DestroyTabPage()
                    End If

                    CType(Me.List(i), UltraTab).InternalOnRemovedFromCollection(Me)
                End If
            Next i
            Me.List.Clear()

            Me.TabControl.VisibleTabs.ClearInternal()

            Me._visibleTabsCount = 0

            Me.TabControl.TabManager.Dirty(True, True, False)

            Me.NotifyPropChange(UltraTabControlPropertyId.Tabs)
        End Sub

        ''' <summary>
        ''' Deletes the tab from the internal list of tabs when the tab has been deleted in a bound source.
        ''' </summary>
        ''' <param name="index">Index of the tab to be deleted.</param>
        Friend Sub BoundTabDeleted(ByVal index As Integer)
            ' A Nothing placeholder's slot is removed too, from both lists, which hold their
            ' placeholders at the same index.
            Dim tab As UltraTab = TryCast(Me.List(index), UltraTab)

            Me.List.RemoveAt(index)

            If tab IsNot Nothing Then
                Me.owningControl.VisibleTabs.RemoveInternal(tab)
            Else
                Me.owningControl.VisibleTabs.List.RemoveAt(index)
            End If

            ' Update the list index of the remaining tabs after the one being deleted.
            For i As Integer = index To Me.List.Count - 1
                tab = TryCast(Me.List(i), UltraTab)
                If tab IsNot Nothing Then
                    tab.InternalSetListIndex(i)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Removes the specified tab from the collection.
        ''' </summary>
        ''' <param name="value">The tab to remove.</param>
        ''' <exception cref="System.NotSupportedException">Collection is read-only.</exception>
        Public Sub Remove(ByVal value As UltraTab)
            ' Do not allow re-entrancy
            If Me.removingTab IsNot Nothing AndAlso Me.removingTab Is value Then
                Return
            End If

            If Me.IsReadOnly Then
                Throw New System.NotSupportedException()
            End If

            If value Is Nothing Then
                Throw New System.ArgumentNullException()
            End If

            ' removingTab stays set for the whole removal, so a nested Remove of the same tab
            ' returns at once. Finally clears it even when a step throws.
            Me.removingTab = value

            Try
                If value Is Me.TabControl.InitialSelectedTab Then
                    Me.TabControl.InitialSelectedTab = Nothing
                End If

                Dim newSelectedItem As ITabItem = Nothing
                Dim wasTabSelected As Boolean = value.Selected

                ' The replacement is looked up while the tab is still in the collection, because
                ' each search is relative to it. Order: previous selectable, next selectable,
                ' previous visible, next visible. Skipped while the control is disposing or
                ' disposed.
                If (wasTabSelected) Then
                    If (Me.TabControl IsNot Nothing AndAlso _
                        Me.TabControl.Disposing = False AndAlso _
                        Me.TabControl.IsDisposed = False) Then
                        newSelectedItem = Me.TabControl.TabManager.GetPreviousSelectableTabItem(value, False)
                        If (newSelectedItem Is Nothing) Then
                            newSelectedItem = Me.TabControl.TabManager.GetNextSelectableTabItem(value, False)
                        End If
                        If (newSelectedItem Is Nothing) Then
                            newSelectedItem = Me.TabControl.TabManager.GetPreviousVisibleTabItem(value, False)
                        End If
                        If (newSelectedItem Is Nothing) Then
                            newSelectedItem = Me.TabControl.TabManager.GetNextVisibleTabItem(value, False)
                        End If
                    End If
                End If

                If value.Visible Then
                    If Me._visibleTabsCount > 0 Then
                        Me._visibleTabsCount -= 1
                    End If

                    Me.TabControl.TabManager.Dirty(True, True, False)
                End If

                RemoveHandler value.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                ' SetSelectedTab must be called with Nothing before the tab is removed from the
                ' collection; otherwise it could add the tab back to the collection.
                If wasTabSelected Then
                    Me.owningControl.SetSelectedTab(Nothing)
                End If

                ' Read while the tab is still in the collection.
                Dim indexInVisItemList As Integer = value.VisibleIndex

                ' InternalRemove also calls OnRemovedFromCollection on the tab.
                Me.InternalRemove(value)

                If indexInVisItemList >= 0 Then
                    Me.owningControl.VisibleTabsWrapper.RemoveAt(indexInVisItemList)
                End If

                ' The replacement is selected only after the old tab is out of both lists.
                If newSelectedItem IsNot Nothing Then
                    Me.owningControl.TabManager.Dirty(False, True, False)
                    Me.owningControl.SetSelectedTab(TryCast(newSelectedItem, UltraTab))
                End If

                value.DestroyTabPage()

                Me.NotifyPropChange(UltraTabControlPropertyId.Tabs, Nothing)

            Finally
                Me.removingTab = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Removes the item at the specified index from the collection.
        ''' </summary>
        ''' <param name="index">The index of the tab to remove.</param>
        ''' <exception cref="System.NotSupportedException">Collection is read-only.</exception>
        ''' <exception cref="ArgumentOutOfRangeException">Index is less than zero or greater than Count.</exception>
        Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
            ' Me(index) goes through GetItem, so in bound mode a placeholder slot is created
            ' before it is removed.
            Me.Remove(Me(index))
        End Sub

#End Region 'Clear/Remove

        ''' <summary>
        ''' Adds 120 dummy tabs to List in UnBound/design mode, so that each tab at index 0 is visibleIndex 0 and does not throw off Tab Indexes.        
        ''' </summary>
        Friend Sub AddDummyTabs()
            ' 120 matches InitialCapacity for a bound control in design mode. Every dummy tab is
            ' added to VisibleTabsWrapper and counted as visible.
            Dim tabs(119) As UltraTab

            For i As Integer = 0 To tabs.Length - 1
                tabs(i) = New UltraTab(Me.owningControl)
                Me.owningControl.VisibleTabsWrapper.Add(tabs(i))
            Next i

            Me.List.AddRange(tabs)

            Me._visibleTabsCount += tabs.Length

            Me.TabControl.TabManager.Dirty(True, True, True)

        End Sub

        Friend Sub RepositionTab(ByVal tabToMove As UltraTab, ByVal relativeTab As UltraTab, ByVal relativePosition As RelativePosition)
            Dim tabToMoveIndex As Integer = tabToMove.Index

            ' If the tabToMove is not in this tabs collection, get outta here.
            If tabToMoveIndex < 0 Then
                Return
            End If

            ' Removed first, so relativeTab's index is measured in the shortened list. Example:
            ' moving A after C in [A, B, C, D] leaves [B, C, D] with C at 1, so A goes in at 2,
            ' giving [B, C, A, D].
            Me.List.RemoveAt(tabToMoveIndex)

            Dim relativeTabIndex As Integer
            If Not relativeTab Is Nothing Then
                relativeTabIndex = Me.List.IndexOf(relativeTab)
            Else
                relativeTabIndex = -1
            End If

            Dim insertIndex As Integer = -1
            If relativePosition = RelativePosition.After Then
                If relativeTabIndex < 0 Then
                    ' Make the tabToMove the first item in the collection if there
                    ' is no relative tab to position it after.
                    insertIndex = 0
                Else
                    insertIndex = relativeTabIndex + 1
                End If
            Else
                ' Make the tabToMove the last item in the collection if there
                ' is no relative tab to position it before.
                If relativeTabIndex < 0 Then
                    insertIndex = Me.List.Count
                Else
                    insertIndex = relativeTabIndex
                End If
            End If

            Me.List.Insert(insertIndex, tabToMove)
        End Sub

        Friend Sub ResetTabListInfo(ByVal tab As UltraTab, ByVal listIndex As Integer, ByVal listObject As Object)
            tab.ResetListIndex(listIndex, listObject)

            ' The tab moves only when it is in the collection, listIndex is non-negative, and the
            ' two positions differ. listIndex then applies to the list after the RemoveAt.
            Dim currentIndex As Integer = Me.IndexOf(tab)
            If currentIndex >= 0 AndAlso listIndex >= 0 AndAlso currentIndex <> listIndex Then
                Me.List.RemoveAt(currentIndex)
                Me.List.Insert(listIndex, tab)
            End If
        End Sub

        ''' <summary>
        ''' Reorders List to match boundList. Each tab moves to the index of its list object, tabs
        ''' with no match drop out of List, and empty slots get new tabs. Afterwards List.Count
        ''' equals boundList.Count and List(i).ListIndex is i. Example: bound list [A, B, C] and
        ''' tabs [C, A]. Tab C lands at 2 and tab A at 0. Slot 1 gets a new tab for B, and
        ''' reInitTabs is True because tabsCounted is 2, not 3.
        ''' </summary>
        Friend Sub SyncTabOrder(ByVal boundList As IList)
            'If the dataList is null, nothing to do
            If boundList Is Nothing OrElse boundList.Count < 1 Then
                Return
            End If

            'Create a hashtable to hold lookups of (objects in the list) -> (listIndex in the list)
            Dim listToListIndexLookup As Hashtable = New Hashtable(boundList.Count, 0.9F)
            Dim tabsCanBeFound As Boolean = True

            'for each item in the list, add it to the hashtable
            Dim index As Integer = 0
            While index < boundList.Count
                Dim listObject As Object = boundList(index)

                Dim comparisionObject As Object = Me.GetObjectForTabComparison(listObject)
                ' One unmappable item abandons the whole sync before List or _visibleTabsCount are
                ' touched, so the current order stays as is.
                If comparisionObject Is Nothing Then
                    tabsCanBeFound = False
                    Exit While
                End If

                Dim holder As ListObjectHolder = New ListObjectHolder(listObject, comparisionObject, index)
                ' Key and value are the same holder. Assigning through the indexer replaces an
                ' existing entry instead of throwing, so if an object appears twice in the bound
                ' list its later index wins.
                listToListIndexLookup(holder) = holder

                index += 1
            End While

            If Not tabsCanBeFound Then
                Return
            End If

            'create an Array of tabs that are sorted w.r.t. their items listIndex
            Dim newTabsArray(boundList.Count - 1) As UltraTab
            Dim currentIndex As Integer 'To iterate over the tabs in the list
            Dim newIndex As Integer 'To iterate over the newArray
            Dim currentTab As UltraTab

            Dim tabsCounted As Integer = 0

            ' Rebuilt from scratch in the final loop, which counts every tab placed in the new
            ' List.
            Me._visibleTabsCount = 0

            'TECHNIQUE:
            'Looks up the list object of each tab in the bound list
            'if it is found, the tab is placed at the list index of its list object
            'if it is not found, the tab is marked to be destroyed
            Dim tabsToBeDestroyed As New ArrayList()
            For currentIndex = 0 To Me.List.Count - 1 'Iterate through the tabs in the list

                currentTab = CType(Me.List(currentIndex), UltraTab) 'Get the tab at List(currentIndex) 
                Dim holder As ListObjectHolder = Nothing

                If Not currentTab Is Nothing AndAlso currentTab.ListObject IsNot Nothing Then
                    Dim listObject As Object = currentTab.ListObject
                    Dim comparisionObject As Object = Me.GetObjectForTabComparison(listObject)
                    If comparisionObject IsNot Nothing Then
                        ' The probe carries the tab's old ListIndex, but Equals ignores it. The
                        ' stored holder supplies the new index.
                        holder = DirectCast(listToListIndexLookup(New ListObjectHolder(listObject, comparisionObject, currentTab.ListIndex)), ListObjectHolder)
                    End If
                End If

                If holder Is Nothing Then
                    If currentTab IsNot Nothing Then
                        tabsToBeDestroyed.Add(currentTab)
                    End If

                    ' Both branches clear the slot, so List holds no tab once this loop ends.
                    List(currentIndex) = Nothing
                Else
                    'Get the newIndex corresponding to the item
                    newIndex = holder.listIndex

                    'If a tab corresponding to the listIndex has already been added
                    'then replace it with a new one
                    If Not newTabsArray(newIndex) Is Nothing AndAlso newTabsArray(newIndex) IsNot currentTab Then
                        tabsToBeDestroyed.Add(newTabsArray(newIndex))
                    End If

                    tabsCounted += 1

                    'Add it to the final array and update the listIndex of the tab
                    newTabsArray(newIndex) = currentTab
                    currentTab.InternalSetListIndex(newIndex)

                    currentTab.InternalSetListObject(holder.listObject)

                    List(currentIndex) = Nothing
                End If
            Next currentIndex

            ' Rebuild VisibleTabs when any tab was set aside, or when the number of matched tabs
            ' differs from the bound list or from List.
            Dim reInitTabs As Boolean = tabsToBeDestroyed.Count <> 0 OrElse _
                tabsCounted <> boundList.Count OrElse _
                tabsCounted <> List.Count

            If reInitTabs Then
                For currentIndex = 0 To Me.List.Count - 1
                    Dim tab As UltraTab = DirectCast(List(currentIndex), UltraTab)
                    If tab IsNot Nothing Then
                        tabsToBeDestroyed.Add(tab)
                    End If
                Next
            End If

            Me.List.Clear()

            Me.List.Capacity = newTabsArray.Length

            Dim newTabs As ArrayList = New ArrayList()

            ' Every gap gets a new tab bound to the list item at that index, and each gap forces
            ' reInitTabs.
            For currentIndex = 0 To newTabsArray.Length - 1
                If newTabsArray(currentIndex) Is Nothing Then
                    newTabsArray(currentIndex) = New UltraTab(Me.TabStripControl, currentIndex)
                    newTabsArray(currentIndex).InternalSetListIndex(currentIndex)
                    newTabsArray(currentIndex).InternalSetListObject(boundList(currentIndex))
                    AddHandler newTabsArray(currentIndex).SubObjectPropChanged, Me.SubObjectPropChangeHandler

                    newTabs.Add(newTabsArray(currentIndex))
                    reInitTabs = True
                End If

                If newTabsArray(currentIndex).Visible Then
                    Me._visibleTabsCount += 1
                End If

                Me.List.Add(newTabsArray(currentIndex))
            Next currentIndex

            If reInitTabs Then
                Me.TabControl.VisibleTabs.ClearInternal()
                Me.TabControl.VisibleTabs.AddRangeInternal(newTabsArray)
            End If

            ' TabDataInitialized fires only after List and VisibleTabs hold the final order, so
            ' handlers see the finished collection.
            For currentIndex = 0 To newTabs.Count - 1
                Me.TabControl.RaiseEvent(UltraTabControlEventId.TabDataInitialized, _
                    New TabDataInitializedEventArgs(CType(newTabs(currentIndex), UltraTab), False))
            Next

            If reInitTabs Then
                ' Reset the FirstDisplayedTab and SelectedTab if they
                ' are not in the list.
                If Not Me.List.Contains(Me.TabControl.FirstDisplayedTab) Then
                    Me.TabControl.TabManager.FirstDisplayedTabItem = TryCast(Me.TabControl.TabManager.FirstVisibleTabItem, UltraTab)
                End If

                If Not Me.List.Contains(Me.TabControl.SelectedTab) Then
                    Me.TabControl.SelectedTab = Me.TabControl.VisibleTabs.FirstSelectableTab
                End If
            End If

            ' The tabs set aside are unhooked and released as ClearData releases its tabs.
            For Each tab As UltraTab In tabsToBeDestroyed
                RemoveHandler tab.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                tab.DestroyTabPage()
                tab.InternalOnRemovedFromCollection(Me)
            Next


        End Sub

        ''' <summary>
        ''' A DataRowView is compared by its DataRow, so a tab matches its row even when the view
        ''' wrapper object differs. Any other object compares as itself. Returns Nothing only for a
        ''' Nothing item.
        ''' </summary>
        Friend Function GetObjectForTabComparison(ByVal listObject As Object) As Object
            Dim rowView As DataRowView = TryCast(listObject, DataRowView)
            If rowView IsNot Nothing Then
                Return rowView.Row
            End If

            Return listObject
        End Function

#Region "GetTabFromObject"

        Private Function GetTabFromObject(ByVal value As Object) As UltraTab
            Dim tab As UltraTab = TryCast(value, UltraTab)

            If tab Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_1"))
            End If

            ' Is this tab already owned by a tabControl? If not, we'll set the owning tabcontrol of this tab to the owning control
            '
            If tab.TabControl Is Nothing Then
                tab.InitControl(Me.owningControl)
            ElseIf Not tab.TabControl Is Me.owningControl Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_2"))
            End If
            Return tab
        End Function

#End Region 'GetTabFromObject

#Region "InsertTabHelper"

        Private Sub InsertTabHelper(ByVal index As Integer, ByVal tab As UltraTab)

            If Me.IsReadOnly Then
                Throw New System.NotSupportedException()
            End If

            ' Visible position for the new tab: right after the tab before index, or at the first
            ' tab's position when inserting at 0. An empty list gives 0. Min clamps an index past
            ' the end to the last tab. Example: inserting at 3 when tab 2 has VisibleIndex 1 gives
            ' 2. Computed before InternalInsert, while List(0) is still the old first tab.
            Dim visibleIndex As Integer = 0

            If Me.List.Count > 0 Then
                If index > 0 Then
                    visibleIndex = Me.InternalGetTab(System.Math.Min(index - 1, Me.List.Count - 1)).VisibleIndex + 1
                Else
                    visibleIndex = Me.InternalGetTab(0).VisibleIndex
                End If
            End If

            AddHandler tab.SubObjectPropChanged, Me.SubObjectPropChangeHandler

            Me.InternalInsert(index, tab)

            If tab.Visible Then
                Me._visibleTabsCount += 1
                Me.TabControl.TabManager.Dirty(True, True, False)
            End If

            Me.owningControl.VisibleTabsWrapper.Insert(visibleIndex, tab)

            ' send out a property change notification
            '
            Me.NotifyPropChange(UltraTabControlPropertyId.Tabs)
        End Sub

#End Region 'InsertTabHelper

#Region "IListImplementation"

        Private Property ILIST_ITEM(ByVal index As Integer) As Object Implements IList.Item
            Get
                ' Calls the base GetItem, bypassing the override, so no placeholder is added or
                ' tab created.
                Return MyBase.GetItem(index)
            End Get

            Set(ByVal Value As Object)
                If Me.IsReadOnly Then
                    Throw New System.NotSupportedException()
                End If

                ' Resolved first, so an invalid value throws before the old tab is removed.
                Dim tab As UltraTab = Me.GetTabFromObject(Value)

                ' out with the old...
                Me.RemoveAt(index)

                ' in with the new.
                Me.InsertTabHelper(index, tab)
            End Set
        End Property

        Private Sub ILIST_Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
            Me.InsertTabHelper(index, Me.GetTabFromObject(value))
        End Sub

        Private Sub ILIST_Remove(ByVal value As Object) Implements IList.Remove
            Me.Remove(Me.GetTabFromObject(value))
        End Sub

#End Region 'IListImplementation

#Region "Properties"

        Private ReadOnly Property DataList() As System.Collections.IList
            Get
                Dim stripControl As UltraTabStripControl = TryCast(owningControl, UltraTabStripControl)

                If Not stripControl Is Nothing AndAlso Not stripControl.List Is Nothing Then
                    Return stripControl.List
                End If

                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Indexer for the tabs collection.
        ''' </summary>
        ''' <exception cref="System.IndexOutOfRangeException">index is out of range.</exception>
        Default Public ReadOnly Overloads Property Item(ByVal key As String) As UltraTab
            Get
                Return CType(Me.GetItem(key), UltraTab)
            End Get
        End Property


        ''' <summary>
        ''' A zero-based index into the collection.
        ''' </summary>
        Default Public ReadOnly Overloads Property Item(ByVal index As Integer) As UltraTab
            Get
                Return CType(Me.GetItem(index), UltraTab)
            End Get
        End Property

        ''' <summary>
        ''' List.IsFixedSize
        ''' </summary>
        Public ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property AllowDuplicateKeys As Boolean
            Get
                ' Bound tabs may share keys.
                Return Me.IsBound
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                ' A bound control is read-only at run time but editable in design mode.
                Return Me.IsBound AndAlso (Not Me.TabControl.IsDesignMode)
            End Get
        End Property

        Private ReadOnly Property IsBound() As Boolean
            Get
                Dim stripControl As UltraTabStripControl = TryCast(owningControl, UltraTabStripControl)

                If Not stripControl Is Nothing AndAlso Not stripControl.DataSource Is Nothing Then
                    Return True
                End If

                Return False
            End Get
        End Property

        Protected Overrides ReadOnly Property InternStrings As Boolean
            Get
                ' We don't want to Intern Strings if we are bound
                Return Not Me.IsBound
            End Get
        End Property

        ''' <summary>
        ''' Returns the initial capacity of the list.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Protected Overrides ReadOnly Property InitialCapacity() As Integer
            Get
                ' 120 in design mode matches AddDummyTabs. At run time it is at least 100 or the
                ' bound count.
                If Me.IsBound Then
                    If Me.owningControl.IsDesignMode Then
                        Return 120
                    Else
                        Return Math.Max(100, Me.TabStripControl.List.Count)
                    End If
                End If

                Return Me._initialCapacity
            End Get

        End Property

        ''' <summary>
        ''' Always the created slots in List, unlike Count in bound mode.
        ''' </summary>
        Friend ReadOnly Property CountInternal() As Integer
            Get
                Dim listCount As Integer
                listCount = Me.List.Count

                Return listCount
            End Get
        End Property ' CountInternal

#Region "Count"
        Public Overrides ReadOnly Property Count() As Integer
            Get
                ' At run time a bound control reports the bound list's count, which can exceed
                ' List.Count because slots are created lazily. A missing list gives 0.
                If (Me.IsBound AndAlso Not Me.owningControl.IsDesignMode) Then
                    Dim boundList As System.Collections.IList = Me.DataList
                    If boundList IsNot Nothing Then
                        Return boundList.Count
                    End If

                    Return 0
                End If

                Return Me.List.Count
            End Get
        End Property
#End Region

        Private ReadOnly Property TabStripControl() As UltraTabStripControl
            Get
                Return TryCast(owningControl, UltraTabStripControl)
            End Get
        End Property


        ''' <summary>
        ''' Associated UltraTabControl.
        ''' </summary>
        Public ReadOnly Property TabControl() As UltraTabControlBase
            Get
                Return Me.owningControl
            End Get
        End Property

        ''' <summary>
        ''' Returns the number of visible tabs in the collection
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property VisibleTabsCount() As Integer
            Get
                ' In bound mode, when the counter differs from Count, every tab is created so the
                ' counter covers them all.
                If Me.IsBound Then
                    If Me.TabControl.VisibleTabs.List.Count > 0 Then
                        If _visibleTabsCount <> Me.Count Then

                            Me.EnsureInternalListCapacity(Me.Count)

                            For i As Integer = 0 To Me.Count - 1


                                Me.InternalGetTab(i)
                            Next

                        End If
                    End If
                End If

                ' Design mode treats every tab as visible.
                If owningControl.IsDesignMode Then
                    Return Me.Count
                Else
                    Return _visibleTabsCount
                End If

            End Get
        End Property

#End Region 'Properties

#Region "ToString"

        Public Overrides Function ToString() As String
            Return ""
        End Function

#End Region 'ToString

    End Class 'UltraTabsCollection

End Namespace 'Infragistics.Win.UltraWinTabControl
