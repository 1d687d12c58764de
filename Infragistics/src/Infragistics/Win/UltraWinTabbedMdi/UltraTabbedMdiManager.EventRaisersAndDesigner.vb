' Raises the tabbed MDI manager's events and supplies its design-time behavior. Each On* raiser
' rejects a null argument, looks up the delegate stored under its key in the component's Events
' list and invokes it with the manager as sender. InvokeEvent is the single dispatcher: it maps an
' event id to the matching raiser and wraps the call with the EventManager's in-progress count. A
' private collection pairs tab groups with proposed extents and packs them into resizing event
' args. FocusHelper replays lost-focus and got-focus notifications on a focused control. The
' designer allows one manager per designer container and sets its MdiParent to the root form.
#Region "Imports"

Imports System
Imports System.Security.Permissions
Imports System.ComponentModel.Design
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinTabs
Imports System.Drawing.Design
Imports Infragistics.Win.Design
Imports Infragistics.Win.UltraWinTabbedMdi.Design
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports Infragistics.Win.Resources

#End Region ' Imports

#Region "UltraTabbedMdiManager Class"

Namespace Infragistics.Win.UltraWinTabbedMdi

Partial Public Class UltraTabbedMdiManager
    Inherits UltraComponentControlManagerBase

#Region "Private Vars"

#End Region ' Private Vars

#Region "Events"

#Region "EventTabDragOver"

    ''' <summary>
    ''' Raises the <see cref="TabDragOver"/> event.
    ''' </summary>
    ''' <param name="e">Provides event data for the <see cref="TabDragOver"/> event.</param>
    Protected Overridable Sub OnTabDragOver(ByVal e As MdiTabDragOverEventArgs)
        ' A null argument is refused at once with an ArgumentNullException whose parameter name
        ' and message come from localized resource strings. The message key differs by argument
        ' type, so raisers that share an args type share a key.
        If e Is Nothing Then
            Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_55"))
        End If

        ' Handlers live in the component's shared Events list under the EventTabDragOver key. When
        ' nobody has subscribed, the lookup yields Nothing and DirectCast passes Nothing through,
        ' which the next check catches.
        Dim eh As MdiTabDragOverEventHandler = DirectCast(Me.Events(EventTabDragOver), MdiTabDragOverEventHandler)

        If eh IsNot Nothing Then
            ' Handlers run synchronously on the calling thread with the manager as sender, so any
            ' changes they make to e are visible to the caller once this returns.
            eh.Invoke(Me, e)
        End If
    End Sub 'OnTabDragOver

#End Region ' EventTabDragOver

#Region "EventTabGroupResizing"

    ''' <summary>
    ''' Ordered list of pairs, each a tab group and its proposed extent, filled through Add and
    ''' turned into one MdiTabGroupResizingEventArgs. Entries keep their insertion order, and that
    ''' order becomes the order of groups and extents in the event.
    ''' </summary>
    Private Class TabGroupExtentInfoCollection
        Implements ICollection

#Region "Member Vars"

        ''' <summary>
        ''' Holds only TabGroupExtentInfo objects, because Add is the only member that inserts.
        ''' </summary>
        Private list As ArrayList

#End Region


#Region "Construction"

        Friend Sub New()
            ' The default capacity of five is only a growth hint; the ArrayList grows past it as
            ' needed.
            Me.New(5)
        End Sub

        Friend Sub New(ByVal capacity As Integer)
            Me.list = New ArrayList(capacity)
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Duplicates are not checked. Adding the same group twice stores two entries, and the
        ''' indexer keyed by group then finds only the first. The new entry is returned so the
        ''' caller can still adjust its NewExtent.
        ''' </summary>
        Friend Function Add(ByVal tabGroup As MdiTabGroup, ByVal newExtent As Integer) As TabGroupExtentInfo
            Dim extentInfo As New TabGroupExtentInfo(tabGroup, newExtent)
            Me.list.Add(extentInfo)
            Return extentInfo
        End Function 'Add

        Friend Function CreateTabGroupResizingArgs() As MdiTabGroupResizingEventArgs
            ' An upper bound of Count - 1 gives arrays of exactly Count slots. With an empty list
            ' the bound is -1, which yields empty arrays rather than an error, and the event then
            ' carries no groups.
            Dim tabGroups(Me.list.Count - 1) As MdiTabGroup
            Dim newExtents(Me.list.Count - 1) As Integer

            For i As Integer = 0 To Me.list.Count - 1 ' we must use a different setup because we rely on indexes into both arrays
                Dim extentInfo As TabGroupExtentInfo = Me(i)
                tabGroups(i) = extentInfo.TabGroup
                newExtents(i) = extentInfo.NewExtent
            Next i

            ' Position i in the group collection matches position i in the extent array. For
            ' example, entries (groupA, 150) and (groupB, 300) become groups {groupA, groupB} and
            ' extents {150, 300}.
            Return New MdiTabGroupResizingEventArgs(New MdiTabGroupsCollection(tabGroups), newExtents)
        End Function 'CreateTabGroupResizingArgs

#End Region 'Methods

#Region "Properties"

#Region "Public"

#Region "Count"

        ''' <summary>
        ''' Public because ICollection.Count is implemented implicitly. It reads the live list, so
        ''' its value changes as Add is called.
        ''' </summary>
        Public ReadOnly Property Count() As Integer Implements ICollection.Count
            Get
                Return Me.list.Count
            End Get
        End Property

#End Region 'Count

#End Region 'Public

#Region "Friend"

#Region "Item"

        Default Friend ReadOnly Property Item(ByVal index As Integer) As TabGroupExtentInfo
            Get
                ' An index outside 0 to Count - 1 makes the ArrayList throw. TryCast does not
                ' yield Nothing here in practice, because only TabGroupExtentInfo entries are
                ' stored.
                Return TryCast(Me.list(index), TabGroupExtentInfo)
            End Get
        End Property 'Item

        ''' <summary>
        ''' A linear search by reference identity, not equality. It returns the first match, or
        ''' Nothing when the group was never added.
        ''' </summary>
        Default Friend ReadOnly Property Item(ByVal tabGroup As MdiTabGroup) As TabGroupExtentInfo
            Get
                For Each extentInfo As TabGroupExtentInfo In Me.list
                    If extentInfo.TabGroup Is tabGroup Then
                        Return extentInfo
                    End If
                Next extentInfo

                Return Nothing
            End Get
        End Property 'Item

#End Region 'Item

#End Region 'Friend

#Region "Private"

#End Region 'Private

#Region "Interfaces"

#Region "ICollection"

#Region "IsSynchronized"

        ''' <summary>
        ''' The interface members are implemented privately, so callers reach them only through an
        ''' ICollection reference; each one forwards to the underlying ArrayList.
        ''' </summary>
        Private ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
            Get
                Return Me.list.IsSynchronized
            End Get
        End Property 'IsSynchronized

#End Region 'IsSynchronized

#Region "SyncRoot"

        Private ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
            Get
                Return Me.list.SyncRoot
            End Get
        End Property 'SyncRoot

#End Region 'SyncRoot

#End Region 'ICollection

#Region "IEnumerable"

#Region "GetEnumerator"

        ''' <summary>
        ''' Enumerates entries in insertion order. Calling Add while an enumeration is running makes
        ''' the ArrayList enumerator throw.
        ''' </summary>
        Private Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.list.GetEnumerator()
        End Function 'GetEnumerator

#End Region 'GetEnumerator

#End Region 'IEnumerable

#End Region 'Interfaces

#End Region 'Properties

#Region "ICollection"

#Region "CopyTo"

        ''' <summary>
        ''' Copies the TabGroupExtentInfo objects themselves, not separate group and extent values,
        ''' starting at the given index of the target array.
        ''' </summary>
        Private Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
            Me.list.CopyTo(array, index)
        End Sub 'CopyTo

#End Region 'CopyTo

#End Region 'ICollection

#Region "IEnumerable"

#Region "GetEnumerator"

#End Region 'GetEnumerator

#End Region

    End Class 'TabGroupExtentInfoCollection

#Region "TabGroupExtentInfo"

    ''' <summary>
    ''' Pairs one tab group with the extent proposed for it. The group is fixed at construction,
    ''' while NewExtent can be changed afterwards.
    ''' </summary>
    Private Class TabGroupExtentInfo

        Friend Sub New(ByVal tabGroup As MdiTabGroup, ByVal newExtent As Integer)
            Me._tabGroup = tabGroup
            Me._newExtent = newExtent
        End Sub 'New

        Friend ReadOnly Property TabGroup() As MdiTabGroup
            Get
                Return Me._tabGroup
            End Get
        End Property 'TabGroup

        Friend Property NewExtent() As Integer
            Get
                Return Me._newExtent
            End Get

            Set(ByVal Value As Integer)
                Me._newExtent = Value
            End Set
        End Property 'NewExtent

        ''' <summary>
        ''' Compares the proposal with the group's current Extent. For example, Extent 200 and
        ''' NewExtent 250 give True, while equal values give False, so unchanged groups can be
        ''' recognized.
        ''' </summary>
        Friend ReadOnly Property IsExtentDifferent() As Boolean
            Get
                Return Me._tabGroup.Extent <> Me._newExtent
            End Get
        End Property 'IsExtentDifferent

        Private _tabGroup As MdiTabGroup

        Private _newExtent As Integer
    End Class 'TabGroupExtentInfo

#End Region

    ''' <summary>
    ''' Raises the <see cref="TabGroupResizing"/> event.
    ''' </summary>
    ''' <param name="e">Provides event data for the <see cref="TabGroupResizing"/> event.</param>
    Protected Overridable Sub OnTabGroupResizing(ByVal e As MdiTabGroupResizingEventArgs)
        If e Is Nothing Then
            Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_56"))
        End If

        Dim eh As MdiTabGroupResizingEventHandler = DirectCast(Me.Events(EventTabGroupResizing), MdiTabGroupResizingEventHandler)

        If eh IsNot Nothing Then
            eh.Invoke(Me, e)
        End If
    End Sub 'OnTabGroupResizing

#End Region 'EventTabGroupResizing

#Region "EventTabGroupResized"

    ''' <summary>
    ''' Raises the <see cref="TabGroupResized"/> event.
    ''' </summary>
    ''' <param name="e">Provides event data for the <see cref="TabGroupResized"/> event.</param>
    Protected Overridable Sub OnTabGroupResized(ByVal e As MdiTabGroupResizedEventArgs)
        If e Is Nothing Then
            Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_57"))
        End If

        Dim eh As MdiTabGroupResizedEventHandler = DirectCast(Me.Events(EventTabGroupResized), MdiTabGroupResizedEventHandler)

        If eh IsNot Nothing Then
            eh.Invoke(Me, e)
        End If
    End Sub 'OnTabGroupResized

#End Region 'EventTabGroupResized

#Region "EventTabGroupScrolling"

    ''' <summary>
    ''' Raises the <see cref="TabGroupScrolling"/> event.
    ''' </summary>
    ''' <param name="e">Provides event data for <see cref="TabGroupScrolling"/>.</param>
    Protected Overridable Sub OnTabGroupScrolling(ByVal e As MdiTabGroupScrollingEventArgs)
        If e Is Nothing Then
            Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_58"))
        End If

        Dim eh As MdiTabGroupScrollingEventHandler = DirectCast(Me.Events(EventTabGroupScrolling), MdiTabGroupScrollingEventHandler)

        If eh IsNot Nothing Then
            eh.Invoke(Me, e)
        End If
    End Sub 'OnTabGroupScrolling

#End Region 'EventTabGroupScrolling

#Region "EventTabGroupScrolled"

    ''' <summary>
    ''' Raises the <see cref="TabGroupScrolled"/> event.
    ''' </summary>
    ''' <param name="e">Provides event data for <see cref="TabGroupScrolled"/>.</param>
    Protected Overridable Sub OnTabGroupScrolled(ByVal e As MdiTabGroupScrolledEventArgs)
        If e Is Nothing Then
            Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_59"))
        End If

        Dim eh As MdiTabGroupScrolledEventHandler = DirectCast(Me.Events(EventTabGroupScrolled), MdiTabGroupScrolledEventHandler)

        If eh IsNot Nothing Then
            eh.Invoke(Me, e)
        End If
    End Sub 'OnTabGroupScrolled

#End Region ' EventTabGroupScrolled

#Region "EventTabSelecting"

    ''' <summary>
    ''' Raises the <see cref="TabSelecting"/> event.
    ''' </summary>
    ''' <param name="e">Provides event data for <see cref="TabSelecting"/>.</param>
    Protected Overridable Sub OnTabSelecting(ByVal e As CancelableMdiTabEventArgs)
        ' Handlers receive cancelable arguments and may set the cancel flag, but this raiser does
        ' not read it; whoever created e must check it after the call.
        If e Is Nothing Then
            Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_53"))
        End If

        Dim eh As CancelableMdiTabEventHandler = DirectCast(Me.Events(EventTabSelecting), CancelableMdiTabEventHandler)

        If eh IsNot Nothing Then
            eh.Invoke(Me, e)
        End If
    End Sub 'OnTabSelecting

#End Region 'EventTabSelecting

#Region "EventTabSelected"

    ''' <summary>
    ''' Raises the <see cref="TabSelected"/> event.
    ''' </summary>
    ''' <param name="e">Provides event data for <see cref="TabSelected"/>.</param>
    Protected Overridable Sub OnTabSelected(ByVal e As MdiTabEventArgs)
        If e Is Nothing Then
            Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_50"))
        End If

        Dim eh As MdiTabEventHandler = DirectCast(Me.Events(EventTabSelected), MdiTabEventHandler)

        If eh IsNot Nothing Then
            eh.Invoke(Me, e)
        End If
    End Sub 'OnTabSelected

#End Region 'EventTabSelected

#Region "EventTabDisplayed"

    ''' <summary>
    ''' Raises the <see cref="TabDisplayed"/> event.
    ''' </summary>
    ''' <param name="e">Provides event data for <see cref="TabDisplayed"/>.</param>
    Protected Overridable Sub OnTabDisplayed(ByVal e As MdiTabEventArgs)
        If e Is Nothing Then
            Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_50"))
        End If

        Dim eh As MdiTabEventHandler = DirectCast(Me.Events(EventTabDisplayed), MdiTabEventHandler)

        If eh IsNot Nothing Then
            eh.Invoke(Me, e)
        End If
    End Sub 'OnTabDisplayed

#End Region 'EventTabDisplayed

#Region "EventTabDisplaying"

    ''' <summary>
    ''' Raises the <see cref="TabDisplaying"/> event.
    ''' </summary>
    ''' <param name="e">Provides event data for <see cref="TabDisplaying"/>.</param>
    Protected Overridable Sub OnTabDisplaying(ByVal e As MdiTabEventArgs)
        If e Is Nothing Then
            Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_50"))
        End If

        Dim eh As MdiTabEventHandler = DirectCast(Me.Events(EventTabDisplaying), MdiTabEventHandler)

        If eh IsNot Nothing Then
            eh.Invoke(Me, e)
        End If
    End Sub 'OnTabDisplaying

#End Region 'EventTabDisplaying

#Region "EventTabMoving"

    ''' <summary>
    ''' Raises the <see cref="TabMoving"/> event.
    ''' </summary>
    ''' <param name="e">Provides event data for <see cref="TabMoving"/>.</param>
    Protected Overridable Sub OnTabMoving(ByVal e As MdiTabMovingEventArgs)
        ' MdiTabMovingEventArgs has its own message key, while the finished move is raised with
        ' plain MdiTabEventArgs by OnTabMoved.
        If e Is Nothing Then
            Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_60"))
        End If

        Dim eh As MdiTabMovingEventHandler = DirectCast(Me.Events(EventTabMoving), MdiTabMovingEventHandler)

        If eh IsNot Nothing Then
            eh.Invoke(Me, e)
        End If
    End Sub

#End Region 'EventTabMoving

#Region "EventTabMoved"

    ''' <summary>
    ''' Raises the <see cref="TabMoved"/> event.
    ''' </summary>
    ''' <param name="e">Provides event data for <see cref="TabMoved"/>.</param>
    Protected Overridable Sub OnTabMoved(ByVal e As MdiTabEventArgs)
        If e Is Nothing Then
            Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_50"))
        End If

        Dim eh As MdiTabEventHandler = DirectCast(Me.Events(EventTabMoved), MdiTabEventHandler)

        If eh IsNot Nothing Then
            eh.Invoke(Me, e)
        End If
    End Sub 'OnTabMoved

#End Region 'EventTabMoved

#Region "EventSplitterDragged"

    ''' <summary>
    ''' Raises the <see cref="SplitterDragged"/> event.
    ''' </summary>
    ''' <param name="e">Provides event data for <see cref="SplitterDragged"/>.</param>
    Protected Overridable Sub OnSplitterDragged(ByVal e As MdiTabGroupEventArgs)
        If e Is Nothing Then
            Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_51"))
        End If

        Dim eh As MdiTabGroupEventHandler = DirectCast(Me.Events(EventSplitterDragged), MdiTabGroupEventHandler)

        If eh IsNot Nothing Then
            eh.Invoke(Me, e)
        End If
    End Sub 'OnSplitterDragged

#End Region 'EventSplitterDragged

#Region "EventSplitterDragging"

    ''' <summary>
    ''' Raises the <see cref="SplitterDragging"/> event.
    ''' </summary>
    ''' <param name="e">Provides event data for <see cref="SplitterDragging"/>.</param>
    Protected Overridable Sub OnSplitterDragging(ByVal e As MdiSplitterDraggingEventArgs)
        If e Is Nothing Then
            Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_61"))
        End If

        Dim eh As MdiSplitterDraggingEventHandler = DirectCast(Me.Events(EventSplitterDragging), MdiSplitterDraggingEventHandler)

        If eh IsNot Nothing Then
            eh.Invoke(Me, e)
        End If
    End Sub 'OnSplitterDragging

#End Region 'EventSplitterDragging

#Region "EventStoreTab"

    ''' <summary>
    ''' Raises the <see cref="StoreTab"/> event.
    ''' </summary>
    ''' <param name="e">Provides event data for <see cref="StoreTab"/>.</param>
    Protected Overridable Sub OnStoreTab(ByVal e As StoreTabEventArgs)
        If e Is Nothing Then
            ' Unlike the other raisers, this one uses literal text for the parameter name and
            ' message instead of localized resource strings.
            Throw New ArgumentNullException("e", "A valid 'StoreTabEventArgs' instance must be specified.")
        End If

        Dim eh As StoreTabEventHandler = DirectCast(Me.Events(EventStoreTab), StoreTabEventHandler)

        If eh IsNot Nothing Then
            eh.Invoke(Me, e)
        End If
    End Sub 'OnStoreTab

#End Region 'EventStoreTab

#Region "EventTabActivated"

    ''' <summary>
    ''' Raises the <see cref="TabActivated"/> event.
    ''' </summary>
    ''' <param name="e">Provides event data for <see cref="TabActivated"/>.</param>
    Protected Overridable Sub OnTabActivated(ByVal e As MdiTabEventArgs)
        If e Is Nothing Then
            Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_50"))
        End If

        Dim eh As MdiTabEventHandler = DirectCast(Me.Events(EventTabActivated), MdiTabEventHandler)

        If eh IsNot Nothing Then
            eh.Invoke(Me, e)
        End If
    End Sub 'OnTabActivated

    ''' <summary>
    ''' Invokes the appropriate event based on the <see cref="TabbedMdiEventIds"/> enumerated value.
    ''' </summary>
    ''' <param name="eventId">The identity of the event</param>
    ''' <param name="e">The arguments to the event</param>
    Friend Sub InvokeEvent(ByVal eventId As TabbedMdiEventIds, ByVal e As System.EventArgs)
        ' When the EventManager reports that this id cannot fire, the method returns without
        ' raising anything and without touching the in-progress count.
        If Not Me.EventManager.CanFireEvent(eventId) Then Return
        ' Undefined enum values are dropped before the counter is incremented, so an unknown id
        ' never leaves a count to undo.
        If Not System.Enum.IsDefined(GetType(TabbedMdiEventIds), eventId) Then Return

        ' This increment is paired with the decrement in Finally, so the in-progress count returns
        ' to its earlier value even if a handler throws.
        Me.EventManager.IncrementInProgress(eventId)

        Try
            ' Each case casts e to the args type its raiser expects. A mismatched or null e
            ' becomes Nothing through TryCast, and the raisers in this file then throw
            ' ArgumentNullException. A defined id with no case here raises nothing but still
            ' raises and restores the count.
            Select Case eventId
                Case TabbedMdiEventIds.InitializeContextMenu
                    Me.OnInitializeContextMenu(TryCast(e, MdiTabContextMenuEventArgs))
                Case TabbedMdiEventIds.InitializeTab
                    Me.OnInitializeTab(TryCast(e, MdiTabEventArgs))
                Case TabbedMdiEventIds.InitializeTabGroup
                    Me.OnInitializeTabGroup(TryCast(e, MdiTabGroupEventArgs))
                Case TabbedMdiEventIds.RestoreTab
                    Me.OnRestoreTab(TryCast(e, RestoreTabEventArgs))
                Case TabbedMdiEventIds.TabClosing
                    Me.OnTabClosing(TryCast(e, CancelableMdiTabEventArgs))
                Case TabbedMdiEventIds.TabClosed
                    Me.OnTabClosed(TryCast(e, MdiTabEventArgs))
                Case TabbedMdiEventIds.TabDragging
                    Me.OnTabDragging(TryCast(e, CancelableMdiTabEventArgs))
                Case TabbedMdiEventIds.TabDragOver
                    Me.OnTabDragOver(TryCast(e, MdiTabDragOverEventArgs))
                Case TabbedMdiEventIds.TabDropped
                    Me.OnTabDropped(TryCast(e, MdiTabDroppedEventArgs))
                Case TabbedMdiEventIds.TabGroupResizing
                    Me.OnTabGroupResizing(TryCast(e, MdiTabGroupResizingEventArgs))
                Case TabbedMdiEventIds.TabGroupResized
                    Me.OnTabGroupResized(TryCast(e, MdiTabGroupResizedEventArgs))
                Case TabbedMdiEventIds.TabGroupScrolling
                    Me.OnTabGroupScrolling(TryCast(e, MdiTabGroupScrollingEventArgs))
                Case TabbedMdiEventIds.TabGroupScrolled
                    Me.OnTabGroupScrolled(TryCast(e, MdiTabGroupScrolledEventArgs))
                Case TabbedMdiEventIds.TabSelecting
                    Me.OnTabSelecting(TryCast(e, CancelableMdiTabEventArgs))
                Case TabbedMdiEventIds.TabSelected
                    Me.OnTabSelected(TryCast(e, MdiTabEventArgs))
                Case TabbedMdiEventIds.TabDisplayed
                    Me.OnTabDisplayed(TryCast(e, MdiTabEventArgs))
                Case TabbedMdiEventIds.TabDisplaying
                    Me.OnTabDisplaying(TryCast(e, MdiTabEventArgs))
                Case TabbedMdiEventIds.SplitterDragged
                    Me.OnSplitterDragged(TryCast(e, MdiTabGroupEventArgs))
                Case TabbedMdiEventIds.SplitterDragging
                    Me.OnSplitterDragging(TryCast(e, MdiSplitterDraggingEventArgs))
                Case TabbedMdiEventIds.TabMoving
                    Me.OnTabMoving(TryCast(e, MdiTabMovingEventArgs))
                Case TabbedMdiEventIds.TabMoved
                    Me.OnTabMoved(TryCast(e, MdiTabEventArgs))
                Case TabbedMdiEventIds.StoreTab
                    Me.OnStoreTab(TryCast(e, StoreTabEventArgs))
                Case TabbedMdiEventIds.TabActivated
                    Me.OnTabActivated(TryCast(e, MdiTabEventArgs))
            End Select
        Finally
            Me.EventManager.DecrementInProgress(eventId)
        End Try
    End Sub

#End Region ' EventTabActivated

#End Region ' Events

#Region "FocusHelper Class"

    ''' <summary>
    ''' Derives from Control only to reach the protected InvokeLostFocus and InvokeGotFocus methods,
    ''' which raise those events on another control without moving focus.
    ''' </summary>
    Friend Class FocusHelper
        Inherits Control

        Friend Sub New()
        End Sub

        Friend Sub ToggleFocus(ByVal control As Control)
            ' Controls that do not have focus are left alone, so no stray focus events reach them.
            If Not control.Focused Then Return

            ' Bug in VS .NET with embeddable editors.
            ' Exception is thrown when embeddable text area is focused and 
            ' send messages. We work around it by only toggling and painting
            ' when the text editor in the UltraGridEditor* is not focused.
            '
            If TypeOf control Is EmbeddableTextBox Then Return

            ' LostFocus is raised before GotFocus, so handlers see a full leave and re-enter cycle
            ' that ends in the focused state, matching the control's real focus.
            MyBase.InvokeLostFocus(control, System.EventArgs.Empty)
            MyBase.InvokeGotFocus(control, System.EventArgs.Empty)
        End Sub

    End Class

#End Region ' FocusHelper Class

End Class

End Namespace

#End Region ' UltraTabbedMdiManager Class

#Region "UltraTabbedMdiManagerDesigner Class"

Namespace Infragistics.Win.UltraWinTabbedMdi.Design

    ''' <summary>
    ''' Design-time support for the manager. It rejects other component types, allows one manager
    ''' per designer container, ties the manager to the form being designed, and hides two
    ''' collection properties from the designer's property list.
    ''' </summary>
    Public Class UltraTabbedMdiManagerDesigner
        Inherits Infragistics.Win.Design.UltraComponentManagerDesigner

#Region "Constructor"

        Public Sub New()

        End Sub

#End Region ' Constructor

#Region "Properties"

        ''' <summary>
        ''' Nothing when the designed component is not a manager, though Initialize rejects that
        ''' case before anything else runs.
        ''' </summary>
        Private ReadOnly Property Manager() As UltraTabbedMdiManager
            Get
                Return TryCast(Me.Component, UltraTabbedMdiManager)
            End Get
        End Property

        ''' <summary>
        ''' Fetched from the designer's services on every access. It is Nothing when no designer
        ''' host is available, which the callers treat as nothing to do.
        ''' </summary>
        Private ReadOnly Property DesignerHost() As IDesignerHost
            Get
                Return TryCast(Me.GetService(GetType(IDesignerHost)), IDesignerHost)
            End Get
        End Property

#End Region ' Properties

#Region "Base Class Overrides"

#Region "Initialize"

        ''' <summary>
        ''' Sets the Component's defaults. 
        ''' </summary>
        ''' <param name="component">The component which the designer is associated.</param>
        Public Overrides Sub Initialize(ByVal component As IComponent)

            ' The type check runs before base initialization, so an unsupported component is never
            ' partly set up.
            If Not TypeOf component Is UltraTabbedMdiManager Then
                Throw New System.NotSupportedException(SR.GetString(Nothing, "LE_V2_Exception_4"))
            End If

            MyBase.Initialize(component)

            ' Because the check runs here, adding a second manager fails during initialization
            ' with NotSupportedException.
            Me.EnsureOnlyOneInstance()

        End Sub 'Initialize

#End Region ' Initialize

#Region "EnsureOnlyOneInstance"

        ''' <summary>
        ''' Does nothing when there is no host or no container, so the one-manager rule is enforced
        ''' only when the designer environment supplies both.
        ''' </summary>
        Private Sub EnsureOnlyOneInstance()
            Dim host = Me.DesignerHost

            If host Is Nothing Then Return

            Dim rootComponent = host.RootComponent

            If host.Container Is Nothing Then Return

            'Verify that only ONE UltraTabbedMdiManager control is on the form
            For Each component As Object In host.Container.Components
                ' The reference comparison skips this designer's own component. Any other manager
                ' in the container, for example one already on the form when a new one is added,
                ' stops initialization with NotSupportedException.
                If TypeOf component Is UltraTabbedMdiManager AndAlso _
                    component IsNot Manager Then
                    Throw New System.NotSupportedException(SR.GetString(Nothing, "LE_V2_Exception_63"))
                End If
            Next

        End Sub

#End Region ' EnsureOnlyOneInstance

        ''' <summary>
        ''' For this path, the base defaults are applied first and then the manager is bound to the
        ''' form being designed.
        ''' </summary>
        Public Overrides Sub OnSetComponentDefaults()
            MyBase.OnSetComponentDefaults()

            Me.SetHostControl()
        End Sub

        ''' <summary>
        ''' Shared by OnSetComponentDefaults and InitializeNonDefault. It acts only when the root
        ''' designed component is a Form, and leaves MdiParent untouched for any other root, such as
        ''' a user control.
        ''' </summary>
        Private Sub SetHostControl()
            Dim host As IDesignerHost = Me.DesignerHost

            If host Is Nothing Then Return

            Dim root As Form = TryCast(host.RootComponent, Form)
            If root Is Nothing Then Return

            Me.Manager.MdiParent = root
        End Sub

#Region "InitializeNonDefault"

        ''' <summary>
        ''' Repeats the single-instance check on this path too. Because the check throws first,
        ''' MdiParent is set only when this is the sole manager.
        ''' </summary>
        Public Overrides Sub InitializeNonDefault()
            MyBase.InitializeNonDefault()

            Me.EnsureOnlyOneInstance()

            Me.SetHostControl()
        End Sub

#End Region ' InitializeNonDefault

#Region "PostFilterProperties"

        Protected Overrides Sub PostFilterProperties(ByVal properties As System.Collections.IDictionary)
            MyBase.PostFilterProperties(properties)

            ' Removing these entries hides TabGroups and HiddenTabs from the designer's property
            ' list; the base filtering runs first, so its result is what gets trimmed.
            properties.Remove("TabGroups")
            properties.Remove("HiddenTabs")
        End Sub

#End Region ' PostFilterProperties 

#End Region ' Base Class Overrides

    End Class

End Namespace

#End Region ' UltraTabbedMdiManagerDesigner Class
