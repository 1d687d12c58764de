' Exposes the control's public events and overrides the base control's disposal, focus, keyboard,
' mouse, wheel, paint, resize, mnemonic and enabled-state handling. Each event keeps its handlers
' in the inherited Events list under its own key constant. The mouse and key overrides maintain
' shared state that other members read: the last group or item that got a left mouse-down,
' edit-mode exit, a temporary empty context menu installed on mouse-down and removed on mouse-up,
' and drag cancellation from the keyboard. OnPaint either advances a running animation one step,
' finishing it with cleanup for its type and starting one queued expand/collapse request, or runs
' a layout pass guarded by _hasPainted. Dispose releases the UI element, editor, license, images,
' streams, cursors and timers before calling the base.
#Region "Imports"

Imports System.Security.Permissions

Imports Infragistics.Shared
Imports Infragistics.Win

#End Region ' Imports

Namespace Infragistics.Win.UltraWinExplorerBar

#Region "UltraExplorerBar"

    Partial Public Class UltraExplorerBar
        Inherits UltraControlBase

#Region "Events"

        ''' <summary>
        ''' Every event in this region uses one pattern: handlers are stored in the Events list
        ''' inherited from Component under a key constant, not in a delegate field per event, so an
        ''' event with no subscribers takes no storage. Each event's key must differ from every
        ''' other event's key, or two events would share one delegate chain and raising either would
        ''' call the handlers of both.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_ActiveItemChanging")> _
        Public Custom Event ActiveItemChanging As ActiveItemChangingEventHandler
            AddHandler(ByVal value As ActiveItemChangingEventHandler)
                ' EventHandlerList.AddHandler combines the new delegate with any already stored
                ' under the key, so adding the same handler twice makes it run twice per raise.
                Me.Events.AddHandler(EVENT_ACTIVEITEMCHANGING, value)
            End AddHandler
            RemoveHandler(ByVal value As ActiveItemChangingEventHandler)
                ' Removes one occurrence of the delegate from the chain stored under the key;
                ' removing a handler that was never added leaves the list as it was.
                Me.Events.RemoveHandler(EVENT_ACTIVEITEMCHANGING, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ActiveItemChangingEventArgs)
                ' The list yields Nothing for a key with no handlers, which the check below turns
                ' into a no-op raise instead of a null call.
                Dim handler As ActiveItemChangingEventHandler = CType(Me.Events(EVENT_ACTIVEITEMCHANGING), ActiveItemChangingEventHandler)
                If handler IsNot Nothing Then
                    ' Handlers run in the order they were added, on the raising thread; an
                    ' exception thrown by one skips the remaining handlers and propagates to the
                    ' code that raised the event.
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Has its own key and args type, separate from ActiveItemChanging, so subscribing to one
        ''' of the pair does not subscribe to the other.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_ActiveItemChanged")> _
        Public Custom Event ActiveItemChanged As ActiveItemChangedEventHandler
            AddHandler(ByVal value As ActiveItemChangedEventHandler)
                Me.Events.AddHandler(EVENT_ACTIVEITEMCHANGED, value)
            End AddHandler
            RemoveHandler(ByVal value As ActiveItemChangedEventHandler)
                Me.Events.RemoveHandler(EVENT_ACTIVEITEMCHANGED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ActiveItemChangedEventArgs)
                Dim handler As ActiveItemChangedEventHandler = CType(Me.Events(EVENT_ACTIVEITEMCHANGED), ActiveItemChangedEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Handlers receive the very ContextMenuInitializingEventArgs object the raiser built, so
        ''' values a handler sets on it are visible to that code once RaiseEvent returns.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_ContextMenuInitializing")> _
        Public Custom Event ContextMenuInitializing As ContextMenuInitializingEventHandler
            AddHandler(ByVal value As ContextMenuInitializingEventHandler)
                Me.Events.AddHandler(EVENT_CONTEXTMENUINITIALIZING, value)
            End AddHandler
            RemoveHandler(ByVal value As ContextMenuInitializingEventHandler)
                Me.Events.RemoveHandler(EVENT_CONTEXTMENUINITIALIZING, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ContextMenuInitializingEventArgs)
                Dim handler As ContextMenuInitializingEventHandler = CType(Me.Events(EVENT_CONTEXTMENUINITIALIZING), ContextMenuInitializingEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Keyed by EVENT_GROUPADDING; as with every event here, the sender argument is passed
        ''' through unchanged, so the raiser decides what handlers see as the sender.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_GroupAdding")> _
        Public Custom Event GroupAdding As GroupAddingEventHandler
            AddHandler(ByVal value As GroupAddingEventHandler)
                Me.Events.AddHandler(EVENT_GROUPADDING, value)
            End AddHandler
            RemoveHandler(ByVal value As GroupAddingEventHandler)
                Me.Events.RemoveHandler(EVENT_GROUPADDING, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As GroupAddingEventArgs)
                Dim handler As GroupAddingEventHandler = CType(Me.Events(EVENT_GROUPADDING), GroupAddingEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Uses its own GroupAddedEventArgs type and key, so handlers attached here are not called
        ''' when GroupAdding is raised.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_GroupAdded")> _
        Public Custom Event GroupAdded As GroupAddedEventHandler
            AddHandler(ByVal value As GroupAddedEventHandler)
                Me.Events.AddHandler(EVENT_GROUPADDED, value)
            End AddHandler
            RemoveHandler(ByVal value As GroupAddedEventHandler)
                Me.Events.RemoveHandler(EVENT_GROUPADDED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As GroupAddedEventArgs)
                Dim handler As GroupAddedEventHandler = CType(Me.Events(EVENT_GROUPADDED), GroupAddedEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Keyed by EVENT_GROUPCLICK; nothing in this file raises it directly, the overrides below
        ''' route clicks and mnemonics through FireEvent with event ids instead.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_GroupClick")> _
        Public Custom Event GroupClick As GroupClickEventHandler
            AddHandler(ByVal value As GroupClickEventHandler)
                Me.Events.AddHandler(EVENT_GROUPCLICK, value)
            End AddHandler
            RemoveHandler(ByVal value As GroupClickEventHandler)
                Me.Events.RemoveHandler(EVENT_GROUPCLICK, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As GroupClickEventArgs)
                Dim handler As GroupClickEventHandler = CType(Me.Events(EVENT_GROUPCLICK), GroupClickEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' The args object for this event is handed to each handler in turn, so a later handler
        ''' sees changes made by an earlier one.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_GroupCollapsing")> _
        Public Custom Event GroupCollapsing As GroupCollapsingEventHandler
            AddHandler(ByVal value As GroupCollapsingEventHandler)
                Me.Events.AddHandler(EVENT_GROUPCOLLAPSING, value)
            End AddHandler
            RemoveHandler(ByVal value As GroupCollapsingEventHandler)
                Me.Events.RemoveHandler(EVENT_GROUPCOLLAPSING, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As GroupCollapsingEventArgs)
                Dim handler As GroupCollapsingEventHandler = CType(Me.Events(EVENT_GROUPCOLLAPSING), GroupCollapsingEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        <LocalizedDescription("LD_UltraExplorerBar_E_GroupCollapsed")> _
        Public Custom Event GroupCollapsed As GroupCollapsedEventHandler
            AddHandler(ByVal value As GroupCollapsedEventHandler)
                Me.Events.AddHandler(EVENT_GROUPCOLLAPSED, value)
            End AddHandler
            RemoveHandler(ByVal value As GroupCollapsedEventHandler)
                Me.Events.RemoveHandler(EVENT_GROUPCOLLAPSED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As GroupCollapsedEventArgs)
                Dim handler As GroupCollapsedEventHandler = CType(Me.Events(EVENT_GROUPCOLLAPSED), GroupCollapsedEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' GroupDragging, GroupDragOver and GroupDropped each have a distinct key and args type; a
        ''' handler for one drag stage receives nothing for the other stages.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_GroupDragging")> _
        Public Custom Event GroupDragging As GroupDraggingEventHandler
            AddHandler(ByVal value As GroupDraggingEventHandler)
                Me.Events.AddHandler(EVENT_GROUPDRAGGING, value)
            End AddHandler
            RemoveHandler(ByVal value As GroupDraggingEventHandler)
                Me.Events.RemoveHandler(EVENT_GROUPDRAGGING, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As GroupDraggingEventArgs)
                Dim handler As GroupDraggingEventHandler = CType(Me.Events(EVENT_GROUPDRAGGING), GroupDraggingEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        <LocalizedDescription("LD_UltraExplorerBar_E_GroupDragOver")> _
        Public Custom Event GroupDragOver As GroupDragOverEventHandler
            AddHandler(ByVal value As GroupDragOverEventHandler)
                Me.Events.AddHandler(EVENT_GROUPDRAGOVER, value)
            End AddHandler
            RemoveHandler(ByVal value As GroupDragOverEventHandler)
                Me.Events.RemoveHandler(EVENT_GROUPDRAGOVER, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As GroupDragOverEventArgs)
                Dim handler As GroupDragOverEventHandler = CType(Me.Events(EVENT_GROUPDRAGOVER), GroupDragOverEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        <LocalizedDescription("LD_UltraExplorerBar_E_GroupDropped")> _
        Public Custom Event GroupDropped As GroupDroppedEventHandler
            AddHandler(ByVal value As GroupDroppedEventHandler)
                Me.Events.AddHandler(EVENT_GROUPDROPPED, value)
            End AddHandler
            RemoveHandler(ByVal value As GroupDroppedEventHandler)
                Me.Events.RemoveHandler(EVENT_GROUPDROPPED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As GroupDroppedEventArgs)
                Dim handler As GroupDroppedEventHandler = CType(Me.Events(EVENT_GROUPDROPPED), GroupDroppedEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' The four group edit-mode events each store handlers under their own key; a handler must
        ''' be attached to each one it wants to receive.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_GroupEnteringEditMode")> _
        Public Custom Event GroupEnteringEditMode As GroupEnteringEditModeEventHandler
            AddHandler(ByVal value As GroupEnteringEditModeEventHandler)
                Me.Events.AddHandler(EVENT_GROUPENTERINGEDITMODE, value)
            End AddHandler
            RemoveHandler(ByVal value As GroupEnteringEditModeEventHandler)
                Me.Events.RemoveHandler(EVENT_GROUPENTERINGEDITMODE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As GroupEnteringEditModeEventArgs)
                Dim handler As GroupEnteringEditModeEventHandler = CType(Me.Events(EVENT_GROUPENTERINGEDITMODE), GroupEnteringEditModeEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        <LocalizedDescription("LD_UltraExplorerBar_E_GroupEnteredEditMode")> _
        Public Custom Event GroupEnteredEditMode As GroupEnteredEditModeEventHandler
            AddHandler(ByVal value As GroupEnteredEditModeEventHandler)
                Me.Events.AddHandler(EVENT_GROUPENTEREDEDITMODE, value)
            End AddHandler
            RemoveHandler(ByVal value As GroupEnteredEditModeEventHandler)
                Me.Events.RemoveHandler(EVENT_GROUPENTEREDEDITMODE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As GroupEnteredEditModeEventArgs)
                Dim handler As GroupEnteredEditModeEventHandler = CType(Me.Events(EVENT_GROUPENTEREDEDITMODE), GroupEnteredEditModeEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        <LocalizedDescription("LD_UltraExplorerBar_E_GroupExitingEditMode")> _
        Public Custom Event GroupExitingEditMode As GroupExitingEditModeEventHandler
            AddHandler(ByVal value As GroupExitingEditModeEventHandler)
                Me.Events.AddHandler(EVENT_GROUPEXITINGEDITMODE, value)
            End AddHandler
            RemoveHandler(ByVal value As GroupExitingEditModeEventHandler)
                Me.Events.RemoveHandler(EVENT_GROUPEXITINGEDITMODE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As GroupExitingEditModeEventArgs)
                Dim handler As GroupExitingEditModeEventHandler = CType(Me.Events(EVENT_GROUPEXITINGEDITMODE), GroupExitingEditModeEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        <LocalizedDescription("LD_UltraExplorerBar_E_GroupExitedEditMode")> _
        Public Custom Event GroupExitedEditMode As GroupExitedEditModeEventHandler
            AddHandler(ByVal value As GroupExitedEditModeEventHandler)
                Me.Events.AddHandler(EVENT_GROUPEXITEDEDITMODE, value)
            End AddHandler
            RemoveHandler(ByVal value As GroupExitedEditModeEventHandler)
                Me.Events.RemoveHandler(EVENT_GROUPEXITEDEDITMODE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As GroupExitedEditModeEventArgs)
                Dim handler As GroupExitedEditModeEventHandler = CType(Me.Events(EVENT_GROUPEXITEDEDITMODE), GroupExitedEditModeEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Keyed by EVENT_GROUPEXPANDING; ProcessMnemonic below toggles group.Expanded, but which
        ''' events that property raises is decided by the group, not here.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_GroupExpanding")> _
        Public Custom Event GroupExpanding As GroupExpandingEventHandler
            AddHandler(ByVal value As GroupExpandingEventHandler)
                Me.Events.AddHandler(EVENT_GROUPEXPANDING, value)
            End AddHandler
            RemoveHandler(ByVal value As GroupExpandingEventHandler)
                Me.Events.RemoveHandler(EVENT_GROUPEXPANDING, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As GroupExpandingEventArgs)
                Dim handler As GroupExpandingEventHandler = CType(Me.Events(EVENT_GROUPEXPANDING), GroupExpandingEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        <LocalizedDescription("LD_UltraExplorerBar_E_GroupExpanded")> _
        Public Custom Event GroupExpanded As GroupExpandedEventHandler
            AddHandler(ByVal value As GroupExpandedEventHandler)
                Me.Events.AddHandler(EVENT_GROUPEXPANDED, value)
            End AddHandler
            RemoveHandler(ByVal value As GroupExpandedEventHandler)
                Me.Events.RemoveHandler(EVENT_GROUPEXPANDED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As GroupExpandedEventArgs)
                Dim handler As GroupExpandedEventHandler = CType(Me.Events(EVENT_GROUPEXPANDED), GroupExpandedEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Keyed by EVENT_GROUPREMOVING, separate from EVENT_GROUPREMOVED below.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_GroupRemoving")> _
        Public Custom Event GroupRemoving As GroupRemovingEventHandler
            AddHandler(ByVal value As GroupRemovingEventHandler)
                Me.Events.AddHandler(EVENT_GROUPREMOVING, value)
            End AddHandler
            RemoveHandler(ByVal value As GroupRemovingEventHandler)
                Me.Events.RemoveHandler(EVENT_GROUPREMOVING, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As GroupRemovingEventArgs)
                Dim handler As GroupRemovingEventHandler = CType(Me.Events(EVENT_GROUPREMOVING), GroupRemovingEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        <LocalizedDescription("LD_UltraExplorerBar_E_GroupRemoved")> _
        Public Custom Event GroupRemoved As GroupRemovedEventHandler
            AddHandler(ByVal value As GroupRemovedEventHandler)
                Me.Events.AddHandler(EVENT_GROUPREMOVED, value)
            End AddHandler
            RemoveHandler(ByVal value As GroupRemovedEventHandler)
                Me.Events.RemoveHandler(EVENT_GROUPREMOVED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As GroupRemovedEventArgs)
                Dim handler As GroupRemovedEventHandler = CType(Me.Events(EVENT_GROUPREMOVED), GroupRemovedEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' The item events from here on mirror the group events, each with its own key constant and
        ''' args type.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_ItemAdding")> _
        Public Custom Event ItemAdding As ItemAddingEventHandler
            AddHandler(ByVal value As ItemAddingEventHandler)
                Me.Events.AddHandler(EVENT_ITEMADDING, value)
            End AddHandler
            RemoveHandler(ByVal value As ItemAddingEventHandler)
                Me.Events.RemoveHandler(EVENT_ITEMADDING, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ItemAddingEventArgs)
                Dim handler As ItemAddingEventHandler = CType(Me.Events(EVENT_ITEMADDING), ItemAddingEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        <LocalizedDescription("LD_UltraExplorerBar_E_ItemAdded")> _
        Public Custom Event ItemAdded As ItemAddedEventHandler
            AddHandler(ByVal value As ItemAddedEventHandler)
                Me.Events.AddHandler(EVENT_ITEMADDED, value)
            End AddHandler
            RemoveHandler(ByVal value As ItemAddedEventHandler)
                Me.Events.RemoveHandler(EVENT_ITEMADDED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ItemAddedEventArgs)
                Dim handler As ItemAddedEventHandler = CType(Me.Events(EVENT_ITEMADDED), ItemAddedEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Keyed by EVENT_ITEMCHECKSTATECHANGING; ProcessMnemonic sets item.Checked for
        ''' state-button items, and what that setter raises is up to the item.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_ItemCheckStateChanging")> _
        Public Custom Event ItemCheckStateChanging As ItemCheckStateChangingEventHandler
            AddHandler(ByVal value As ItemCheckStateChangingEventHandler)
                Me.Events.AddHandler(EVENT_ITEMCHECKSTATECHANGING, value)
            End AddHandler
            RemoveHandler(ByVal value As ItemCheckStateChangingEventHandler)
                Me.Events.RemoveHandler(EVENT_ITEMCHECKSTATECHANGING, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ItemCheckStateChangingEventArgs)
                Dim handler As ItemCheckStateChangingEventHandler = CType(Me.Events(EVENT_ITEMCHECKSTATECHANGING), ItemCheckStateChangingEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        <LocalizedDescription("LD_UltraExplorerBar_E_ItemCheckStateChanged")> _
        Public Custom Event ItemCheckStateChanged As ItemCheckStateChangedEventHandler
            AddHandler(ByVal value As ItemCheckStateChangedEventHandler)
                Me.Events.AddHandler(EVENT_ITEMCHECKSTATECHANGED, value)
            End AddHandler
            RemoveHandler(ByVal value As ItemCheckStateChangedEventHandler)
                Me.Events.RemoveHandler(EVENT_ITEMCHECKSTATECHANGED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ItemCheckStateChangedEventArgs)
                Dim handler As ItemCheckStateChangedEventHandler = CType(Me.Events(EVENT_ITEMCHECKSTATECHANGED), ItemCheckStateChangedEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Its RaiseEvent takes the general ItemEventArgs rather than a dedicated args type;
        ''' ProcessMnemonic passes UltraExplorerBarEventIds.ItemClick and a new ItemEventArgs to
        ''' FireEvent when a mnemonic selects a button-style item.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_ItemClick")> _
        Public Custom Event ItemClick As ItemClickEventHandler
            AddHandler(ByVal value As ItemClickEventHandler)
                Me.Events.AddHandler(EVENT_ITEMCLICK, value)
            End AddHandler
            RemoveHandler(ByVal value As ItemClickEventHandler)
                Me.Events.RemoveHandler(EVENT_ITEMCLICK, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ItemEventArgs)
                Dim handler As ItemClickEventHandler = CType(Me.Events(EVENT_ITEMCLICK), ItemClickEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Also raised with ItemEventArgs; OnDoubleClick passes
        ''' UltraExplorerBarEventIds.ItemDoubleClick to FireEvent only for enabled state-button
        ''' items.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_ItemDoubleClick")> _
        Public Custom Event ItemDoubleClick As ItemDoubleClickEventHandler
            AddHandler(ByVal value As ItemDoubleClickEventHandler)
                Me.Events.AddHandler(EVENT_ITEMDOUBLECLICK, value)
            End AddHandler
            RemoveHandler(ByVal value As ItemDoubleClickEventHandler)
                Me.Events.RemoveHandler(EVENT_ITEMDOUBLECLICK, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ItemEventArgs)
                Dim handler As ItemDoubleClickEventHandler = CType(Me.Events(EVENT_ITEMDOUBLECLICK), ItemDoubleClickEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Each of the three item drag events is stored under its own key, independent of the
        ''' matching group drag events.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_ItemDragging")> _
        Public Custom Event ItemDragging As ItemDraggingEventHandler
            AddHandler(ByVal value As ItemDraggingEventHandler)
                Me.Events.AddHandler(EVENT_ITEMDRAGGING, value)
            End AddHandler
            RemoveHandler(ByVal value As ItemDraggingEventHandler)
                Me.Events.RemoveHandler(EVENT_ITEMDRAGGING, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ItemDraggingEventArgs)
                Dim handler As ItemDraggingEventHandler = CType(Me.Events(EVENT_ITEMDRAGGING), ItemDraggingEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        <LocalizedDescription("LD_UltraExplorerBar_E_ItemDragOver")> _
        Public Custom Event ItemDragOver As ItemDragOverEventHandler
            AddHandler(ByVal value As ItemDragOverEventHandler)
                Me.Events.AddHandler(EVENT_ITEMDRAGOVER, value)
            End AddHandler
            RemoveHandler(ByVal value As ItemDragOverEventHandler)
                Me.Events.RemoveHandler(EVENT_ITEMDRAGOVER, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ItemDragOverEventArgs)
                Dim handler As ItemDragOverEventHandler = CType(Me.Events(EVENT_ITEMDRAGOVER), ItemDragOverEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        <LocalizedDescription("LD_UltraExplorerBar_E_ItemDropped")> _
        Public Custom Event ItemDropped As ItemDroppedEventHandler
            AddHandler(ByVal value As ItemDroppedEventHandler)
                Me.Events.AddHandler(EVENT_ITEMDROPPED, value)
            End AddHandler
            RemoveHandler(ByVal value As ItemDroppedEventHandler)
                Me.Events.RemoveHandler(EVENT_ITEMDROPPED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ItemDroppedEventArgs)
                Dim handler As ItemDroppedEventHandler = CType(Me.Events(EVENT_ITEMDROPPED), ItemDroppedEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Handlers for the four item edit-mode events are stored separately from the group
        ''' edit-mode events, even though both follow the same entering, entered, exiting, exited
        ''' sequence of names.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_ItemEnteringEditMode")> _
        Public Custom Event ItemEnteringEditMode As ItemEnteringEditModeEventHandler
            AddHandler(ByVal value As ItemEnteringEditModeEventHandler)
                Me.Events.AddHandler(EVENT_ITEMENTERINGEDITMODE, value)
            End AddHandler
            RemoveHandler(ByVal value As ItemEnteringEditModeEventHandler)
                Me.Events.RemoveHandler(EVENT_ITEMENTERINGEDITMODE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ItemEnteringEditModeEventArgs)
                Dim handler As ItemEnteringEditModeEventHandler = CType(Me.Events(EVENT_ITEMENTERINGEDITMODE), ItemEnteringEditModeEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        <LocalizedDescription("LD_UltraExplorerBar_E_ItemEnteredEditMode")> _
        Public Custom Event ItemEnteredEditMode As ItemEnteredEditModeEventHandler
            AddHandler(ByVal value As ItemEnteredEditModeEventHandler)
                Me.Events.AddHandler(EVENT_ITEMENTEREDEDITMODE, value)
            End AddHandler
            RemoveHandler(ByVal value As ItemEnteredEditModeEventHandler)
                Me.Events.RemoveHandler(EVENT_ITEMENTEREDEDITMODE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ItemEnteredEditModeEventArgs)
                Dim handler As ItemEnteredEditModeEventHandler = CType(Me.Events(EVENT_ITEMENTEREDEDITMODE), ItemEnteredEditModeEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        <LocalizedDescription("LD_UltraExplorerBar_E_ItemExitingEditMode")> _
        Public Custom Event ItemExitingEditMode As ItemExitingEditModeEventHandler
            AddHandler(ByVal value As ItemExitingEditModeEventHandler)
                Me.Events.AddHandler(EVENT_ITEMEXITINGEDITMODE, value)
            End AddHandler
            RemoveHandler(ByVal value As ItemExitingEditModeEventHandler)
                Me.Events.RemoveHandler(EVENT_ITEMEXITINGEDITMODE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ItemExitingEditModeEventArgs)
                Dim handler As ItemExitingEditModeEventHandler = CType(Me.Events(EVENT_ITEMEXITINGEDITMODE), ItemExitingEditModeEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        <LocalizedDescription("LD_UltraExplorerBar_E_ItemExitedEditMode")> _
        Public Custom Event ItemExitedEditMode As ItemExitedEditModeEventHandler
            AddHandler(ByVal value As ItemExitedEditModeEventHandler)
                Me.Events.AddHandler(EVENT_ITEMEXITEDEDITMODE, value)
            End AddHandler
            RemoveHandler(ByVal value As ItemExitedEditModeEventHandler)
                Me.Events.RemoveHandler(EVENT_ITEMEXITEDEDITMODE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ItemExitedEditModeEventArgs)
                Dim handler As ItemExitedEditModeEventHandler = CType(Me.Events(EVENT_ITEMEXITEDEDITMODE), ItemExitedEditModeEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Keyed by EVENT_ITEMREMOVING, separate from EVENT_ITEMREMOVED below.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_ItemRemoving")> _
        Public Custom Event ItemRemoving As ItemRemovingEventHandler
            AddHandler(ByVal value As ItemRemovingEventHandler)
                Me.Events.AddHandler(EVENT_ITEMREMOVING, value)
            End AddHandler
            RemoveHandler(ByVal value As ItemRemovingEventHandler)
                Me.Events.RemoveHandler(EVENT_ITEMREMOVING, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ItemRemovingEventArgs)
                Dim handler As ItemRemovingEventHandler = CType(Me.Events(EVENT_ITEMREMOVING), ItemRemovingEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        <LocalizedDescription("LD_UltraExplorerBar_E_ItemRemoved")> _
        Public Custom Event ItemRemoved As ItemRemovedEventHandler
            AddHandler(ByVal value As ItemRemovedEventHandler)
                Me.Events.AddHandler(EVENT_ITEMREMOVED, value)
            End AddHandler
            RemoveHandler(ByVal value As ItemRemovedEventHandler)
                Me.Events.RemoveHandler(EVENT_ITEMREMOVED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ItemRemovedEventArgs)
                Dim handler As ItemRemovedEventHandler = CType(Me.Events(EVENT_ITEMREMOVED), ItemRemovedEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Separate from ContextMenuInitializing: it has its own key and
        ''' NavigationContextMenuInitializingEventArgs, so handlers of one are never called for the
        ''' other.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_NavigationContextMenuInitializing")> _
        Public Custom Event NavigationContextMenuInitializing As NavigationContextMenuInitializingEventHandler
            AddHandler(ByVal value As NavigationContextMenuInitializingEventHandler)
                Me.Events.AddHandler(EVENT_NAVIGATIONCONTEXTMENUINITIALIZING, value)
            End AddHandler
            RemoveHandler(ByVal value As NavigationContextMenuInitializingEventHandler)
                Me.Events.RemoveHandler(EVENT_NAVIGATIONCONTEXTMENUINITIALIZING, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As NavigationContextMenuInitializingEventArgs)
                Dim handler As NavigationContextMenuInitializingEventHandler = CType(Me.Events(EVENT_NAVIGATIONCONTEXTMENUINITIALIZING), NavigationContextMenuInitializingEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Keyed by EVENT_NAVIGATIONOPTIONSDIALOGDISPLAYING; the handler receives the args object
        ''' by reference, so the raiser can read back what handlers put into it.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_NavigationOptionsDialogDisplaying")> _
        Public Custom Event NavigationOptionsDialogDisplaying As NavigationOptionsDialogDisplayingEventHandler
            AddHandler(ByVal value As NavigationOptionsDialogDisplayingEventHandler)
                Me.Events.AddHandler(EVENT_NAVIGATIONOPTIONSDIALOGDISPLAYING, value)
            End AddHandler
            RemoveHandler(ByVal value As NavigationOptionsDialogDisplayingEventHandler)
                Me.Events.RemoveHandler(EVENT_NAVIGATIONOPTIONSDIALOGDISPLAYING, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As NavigationOptionsDialogDisplayingEventArgs)
                Dim handler As NavigationOptionsDialogDisplayingEventHandler = CType(Me.Events(EVENT_NAVIGATIONOPTIONSDIALOGDISPLAYING), NavigationOptionsDialogDisplayingEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Keyed by EVENT_OPENINNEWWINDOW, with its own OpenInNewWindowEventArgs.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_OpenInNewWindow")> _
        Public Custom Event OpenInNewWindow As OpenInNewWindowEventHandler
            AddHandler(ByVal value As OpenInNewWindowEventHandler)
                Me.Events.AddHandler(EVENT_OPENINNEWWINDOW, value)
            End AddHandler
            RemoveHandler(ByVal value As OpenInNewWindowEventHandler)
                Me.Events.RemoveHandler(EVENT_OPENINNEWWINDOW, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As OpenInNewWindowEventArgs)
                Dim handler As OpenInNewWindowEventHandler = CType(Me.Events(EVENT_OPENINNEWWINDOW), OpenInNewWindowEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' The last pair of events, with separate keys for the changing and changed stages of the
        ''' selected group.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBar_E_SelectedGroupChanging")> _
        Public Custom Event SelectedGroupChanging As SelectedGroupChangingEventHandler
            AddHandler(ByVal value As SelectedGroupChangingEventHandler)
                Me.Events.AddHandler(EVENT_SELECTEDGROUPCHANGING, value)
            End AddHandler
            RemoveHandler(ByVal value As SelectedGroupChangingEventHandler)
                Me.Events.RemoveHandler(EVENT_SELECTEDGROUPCHANGING, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As SelectedGroupChangingEventArgs)
                Dim handler As SelectedGroupChangingEventHandler = CType(Me.Events(EVENT_SELECTEDGROUPCHANGING), SelectedGroupChangingEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        <LocalizedDescription("LD_UltraExplorerBar_E_SelectedGroupChanged")> _
        Public Custom Event SelectedGroupChanged As SelectedGroupChangedEventHandler
            AddHandler(ByVal value As SelectedGroupChangedEventHandler)
                Me.Events.AddHandler(EVENT_SELECTEDGROUPCHANGED, value)
            End AddHandler
            RemoveHandler(ByVal value As SelectedGroupChangedEventHandler)
                Me.Events.RemoveHandler(EVENT_SELECTEDGROUPCHANGED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As SelectedGroupChangedEventArgs)
                Dim handler As SelectedGroupChangedEventHandler = CType(Me.Events(EVENT_SELECTEDGROUPCHANGED), SelectedGroupChangedEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region ' Events

#Region "Base Class Overrides"

#Region "Protected"

        ''' <summary>
        ''' Returns a reference to this control's ControlUIElement
        ''' </summary>
        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                ' The element is created on first access and kept; because Dispose clears the
                ' field, an access after disposal builds a new element instead of returning
                ' Nothing.
                If _controlUIElement Is Nothing Then
                    _controlUIElement = New UltraExplorerBarUIElement(Me)
                End If

                Return _controlUIElement
            End Get
        End Property

        ''' <summary>
        ''' Windows Forms uses this size when no explicit size is assigned: 175 pixels wide by 230
        ''' high.
        ''' </summary>
        Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
            Get
                ' BR19321
                ' Updated DefaultSize with new value
                Return New Size(175, 230)
            End Get
        End Property

        ''' <summary>
        ''' Disposes of the control
        ''' </summary>
        ''' <param name="disposing"></param>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Managed members are released only when called with disposing True; the base Dispose
            ' is still called either way at the end.
            If disposing Then

                ' 7.3 Performance
                ' Explicitly dispose the control UI element, which disposes all of its children.
                If Not Me._controlUIElement Is Nothing Then
                    ' Disposed first so its child elements are released before the resources they
                    ' draw with (images, cursors) are freed below; the field is cleared so a
                    ' second Dispose skips it.
                    Me._controlUIElement.Dispose()
                    Me._controlUIElement = Nothing
                End If

                ' Dispose of our embedded editor
                '
                If Not Me.defaultEmbeddableEditor Is Nothing Then
                    ' An editor already disposed is not disposed again; otherwise it is taken out
                    ' of edit mode first so it is not torn down mid-edit.
                    If Not Me.defaultEmbeddableEditor.Disposed Then
                        If Me.defaultEmbeddableEditor.IsInEditMode Then
                            ' Also discard the changes.
                            Me.defaultEmbeddableEditor.ExitEditMode(True, False)
                        End If
                        Me.defaultEmbeddableEditor.Dispose()
                    End If
                    ' Cleared whether or not it was already disposed, so later code sees no
                    ' editor.
                    Me.defaultEmbeddableEditor = Nothing
                End If

                ' The license object is disposed once and its reference dropped so a repeated
                ' Dispose finds Nothing.
                If Not Me.license Is Nothing Then
                    Me.license.Dispose()
                    Me.license = Nothing
                End If

#Region "Dispose of System.Drawing.Image members"
                ' Each image is tested and disposed through its property, while the backing field
                ' is what gets set to Nothing afterwards.
                If Not Me.expansionButtonImage Is Nothing Then
                    Me.expansionButtonImage.Dispose()
                    Me._expansionButtonImage = Nothing
                End If
                If Not Me.expansionButtonImageRotated Is Nothing Then
                    Me.expansionButtonImageRotated.Dispose()
                    Me._expansionButtonImageRotated = Nothing
                End If
                If Not Me.expansionIndicatorCollapsedImage Is Nothing Then
                    Me.expansionIndicatorCollapsedImage.Dispose()
                    Me._expansionIndicatorCollapsedImage = Nothing
                End If
                If Not Me.expansionIndicatorExpandedImage Is Nothing Then
                    Me.expansionIndicatorExpandedImage.Dispose()
                    Me._expansionIndicatorExpandedImage = Nothing
                End If
                If Not Me.defaultItemImageSmall Is Nothing Then
                    Me.defaultItemImageSmall.Dispose()
                    Me.defaultItemImageSmall = Nothing
                End If
                If Not Me.defaultItemImageLarge Is Nothing Then
                    Me.defaultItemImageLarge.Dispose()
                    Me.defaultItemImageLarge = Nothing
                End If

                ' The image streams are closed rather than disposed, and their fields cleared so
                ' they are closed only once.
                If Not Me.defaultItemImageStreamSmall Is Nothing Then
                    Me.defaultItemImageStreamSmall.Close()
                    Me.defaultItemImageStreamSmall = Nothing
                End If
                If Not Me.defaultItemImageStreamLarge Is Nothing Then
                    Me.defaultItemImageStreamLarge.Close()
                    Me.defaultItemImageStreamLarge = Nothing
                End If

                ' Cursors are disposed through their properties and the backing fields cleared, in
                ' the same way as the images above.
                If Me.dragCursor IsNot Nothing Then
                    Me.dragCursor.Dispose()
                    Me._dragCursor = Nothing
                End If
                If Me.dragPlusCursor IsNot Nothing Then
                    Me.dragPlusCursor.Dispose()
                    Me._dragPlusCursor = Nothing
                End If

                ' UWE578
                ' 
                If Not Me.dragHoverTimer Is Nothing Then
                    ' The Tick handler is detached before the timer is disposed so the timer holds
                    ' no delegate that refers back to this control.
                    RemoveHandler Me.dragHoverTimer.Tick, AddressOf Me.OnDragHover
                    Me.dragHoverTimer.Dispose()
                    Me._dragHoverTimer = Nothing
                End If

                ' TFS16485
                ' Dispose the drag-scroll timer.
                '
                If Not Me.dragScrollTimer Is Nothing Then
                    RemoveHandler Me.dragScrollTimer.Tick, AddressOf Me.OnDragScroll
                    Me.dragScrollTimer.Dispose()
                    Me._dragScrollTimer = Nothing
                End If

#End Region ' Dispose of System.Drawing.Image members

            End If
            ' Runs after all members above are released, whatever the value of disposing.
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Indicates whether the control or its children have focus.
        ''' </summary>
        ''' <param name="keyData"></param>
        Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
            ' When neither the control nor a child has focus, no key is claimed as an input key,
            ' leaving it to normal dialog-key processing such as Tab navigation.
            If False = MyBase.ContainsFocus Then
                Return False
            End If

            ' BR35113
            ' Added IsKeyMapped method to the KeyActionMappings collection.
            '
            ' ----------------------------------------------------------------------
            If KeyActionMappings.IsKeyMapped(keyData, CType(Me.CurrentState, Long)) Then
                ' A key mapped in KeyActionMappings for the control's current state (cast to Long
                ' for the lookup) is claimed, so it reaches the key-down handling instead of being
                ' consumed as a dialog key.
                Return True
            End If
            ' ----------------------------------------------------------------------

            Return MyBase.IsInputKey(keyData)
        End Function

        ''' <summary>
        ''' At design time, points over groups, items, scroll buttons, the navigation splitter bar
        ''' or the overflow button are reported as active so the control handles clicks there
        ''' itself; other points fall back to the base decision.
        ''' </summary>
        Protected Overrides Function IsPointDesignTimeActive(ByVal pt As System.Drawing.Point) As Boolean
            ' DNF133
            ' New UIElement type that is for the state button and owner
            ' draw portions of the item.
            '
            Dim element As UIElement = Me.ControlUIElement.ElementFromPoint(pt)
            If element IsNot Nothing Then
                ' Groups, items and the overflow button match when the hit element has one of them
                ' as an ancestor, while scroll buttons and the splitter bar match only when the
                ' hit element is itself of that type.
                If element.GetAncestor(GetType(GroupUIElement)) IsNot Nothing OrElse _
                    element.GetAncestor(GetType(ItemUIElement)) IsNot Nothing OrElse _
                    TypeOf element Is ScrollButtonUIElement OrElse _
                    TypeOf element Is NavigationSplitterBarUIElement OrElse _
                    element.GetAncestor(GetType(NavigationOverflowButtonUIElement)) IsNot Nothing Then
                    Return True
                End If
            End If

            ' Also reached when no element lies under the point.
            Return MyBase.IsPointDesignTimeActive(pt)
        End Function

#End Region ' Protected

#Region "OnCreateControl"
        ''' <summary>
        ''' Adds nothing to the base behavior.
        ''' </summary>
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
        End Sub
#End Region ' OnCreateControl

#Region "OnGotFocus"
        ''' <summary>
        ''' The base runs first, so the GotFocus event is raised before the elements are dirtied.
        ''' </summary>
        Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
            MyBase.OnGotFocus(e)

            ' Make the control redraw so the focus appearance is updated.
            Me.ControlUIElement.DirtyChildElements()
        End Sub
#End Region ' OnGotFocus

#Region "OnLostFocus"
        ''' <summary>
        ''' As in OnGotFocus, the base runs before the elements are dirtied.
        ''' </summary>
        Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
            MyBase.OnLostFocus(e)

            ' Make the control redraw so the non-focus appearance is shown.
            Me.ControlUIElement.DirtyChildElements()
        End Sub
#End Region ' OnLostFocus

#Region "OnKeyDown (through the old API)"
        ''' <summary>
        ''' KeyData must equal Keys.Escape exactly, so Escape pressed together with a modifier such
        ''' as Shift does not cancel the drag.
        ''' </summary>
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            ' FR14028
            ' If the escape key is pressed then cancel the drag operaion.
            '
            ' Allow to cancel drag operation using the escape key.
            '
            If e.KeyData = Keys.Escape AndAlso Me.isInDragOperation Then
                ' BR15531
                CType(Me, ISelectionManager).OnDragEnd(True)
            End If

            ' When the control key is pressed, QueryDragDropInfo is not called, so refresh
            ' the drag-drop info.
            '
            If e.KeyCode = Keys.ControlKey AndAlso Me.isInDragOperation Then
                ' The cursor position is in screen coordinates and is converted to client
                ' coordinates before the drag-drop information is refreshed for that point.
                Dim currentCursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current
                Dim pt As Point = Me.PointToClient(System.Windows.Forms.Cursor.Position)
                Me.RefreshDragDropInfo(pt, currentCursor)

                ' Cursor.Current is assigned only when the refresh has left currentCursor
                ' different from the cursor now shown, avoiding a needless cursor change.
                If currentCursor IsNot System.Windows.Forms.Cursor.Current Then
                    System.Windows.Forms.Cursor.Current = currentCursor
                End If
            End If

            ' Called after the drag handling, so the KeyDown event fires after a drag has already
            ' been cancelled or refreshed.
            MyBase.OnKeyDown(e)
        End Sub
#End Region ' OnKeyDown (through the old API)

#Region "OnMouseEnterElement"
        Protected Overrides Sub OnMouseEnterElement(ByVal e As UIElementEventArgs)
            ' Re-entrancy guard: when EventManager reports the notification cannot fire, the base
            ' is skipped entirely, so a nested enter notification raised while one is in progress
            ' is dropped.
            If EventManager.CanFireEvent(UltraExplorerBarEventIds.MouseEnterElement) = False Then
                Return
            End If

            ' The in-progress count is raised before the base call and lowered after it, on both
            ' the normal and the exception path, so each entry is matched by exactly one
            ' decrement.
            EventManager.IncrementInProgress(UltraExplorerBarEventIds.MouseEnterElement)
            Try
                MyBase.OnMouseEnterElement(e)
            Catch ex As Exception
                If Me Is Nothing Then
                    Throw ex
                Else
                    ' Without this decrement an exception from the base would leave the count
                    ' raised after the method exits; Throw without an argument rethrows with the
                    ' original stack trace.
                    EventManager.DecrementInProgress(UltraExplorerBarEventIds.MouseEnterElement)
                    Throw
                End If
            End Try
            EventManager.DecrementInProgress(UltraExplorerBarEventIds.MouseEnterElement)
        End Sub
#End Region ' OnMouseEnterElement

#Region "OnMouseLeaveElement"

        Protected Overrides Sub OnMouseLeaveElement(ByVal e As UIElementEventArgs)
            ' Same guard as OnMouseEnterElement, using the MouseLeaveElement event id.
            If EventManager.CanFireEvent(UltraExplorerBarEventIds.MouseLeaveElement) = False Then
                Return
            End If

            EventManager.IncrementInProgress(UltraExplorerBarEventIds.MouseLeaveElement)
            Try
                MyBase.OnMouseLeaveElement(e)
            Catch ex As Exception
                If Me Is Nothing Then
                    Throw ex
                Else
                    ' Lowers the count before rethrowing so a failed leave notification does not
                    ' leave the id marked in progress.
                    EventManager.DecrementInProgress(UltraExplorerBarEventIds.MouseLeaveElement)
                    Throw
                End If
            End Try
            EventManager.DecrementInProgress(UltraExplorerBarEventIds.MouseLeaveElement)
        End Sub

#End Region ' OnMouseLeaveElement

#Region "OnMouseWheel"
        ''' <summary>
        ''' OnMouseWheel method
        ''' </summary>
        ''' <param name="e"></param>
        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            ' The base runs first, so the MouseWheel event fires even when the control is
            ' unfocused or has no groups.
            MyBase.OnMouseWheel(e)

            ' Wheel input scrolls only when the control itself has focus; a focused child control
            ' does not count here.
            If Not MyBase.Focused Then
                Return
            End If

            ' If there are no groups then bail.
            If Me.Groups.Count = 0 Then Return

            ' BR13527
            ' If there isn't enough room to display a scroll bar, then the listbar style
            ' doesn't display a scroll bar when an expanded group contains lots of items.
            ' See OnMouseWheel method in UltraExplorerBarGroup class. Changed the
            ' condition below to handle the listbar style properly.
            ' 
            If Not Me.CurrentStyleSupportsScrollableGroups AndAlso Not Me.SelectedGroup Is Nothing Then
                Dim group As UltraExplorerBarGroup = Me.SelectedGroup
                ' In the non-scrollable style each wheel message moves one small step regardless
                ' of its size: a negative delta (wheel turned toward the user) steps down, while
                ' zero or positive steps up.
                If e.Delta < 0 Then
                    group.DoVerticalScroll_Listbar(ScrollEventType.SmallIncrement)
                Else
                    group.DoVerticalScroll_Listbar(ScrollEventType.SmallDecrement)
                End If
            Else
                ' Example with the wheel turned one notch away from the user and three scroll
                ' lines per notch: Delta 120 gives (120 \ 120) * 3 * -1 = -3 lines and pointDelta
                ' -45, so ScrollPosition drops by 45; Delta -240 gives +6 lines and +90. Integer
                ' division means a partial delta below 120, such as 60, scrolls nothing.
                Dim lineDelta As Integer = (e.Delta \ 120) * SystemInformation.MouseWheelScrollLines * -1
                Dim pointDelta As Integer = lineDelta * 15

                ' The scrollbar metrics are reset before ScrollPosition is changed so the new
                ' position is applied against the current layout.
                Me.ResetScrollbarMetrics()
                Me.ScrollPosition = Me.ScrollPosition + pointDelta
            End If
        End Sub
#End Region ' OnMouseWheel

#Region "OnMouseDown"
        ''' <summary>
        ''' The item under the point is looked up first and wins over the group; both lookups use
        ''' client coordinates from the mouse arguments.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            Dim pt As New Point(e.X, e.Y)
            Dim item As UltraExplorerBarItem = Me.ItemFromPoint(e.X, e.Y)
            Dim group As UltraExplorerBarGroup = Me.GroupFromPoint(e.X, e.Y)

            ' Found while reviewing BR18734
            ' Moved declaration out of inner code block
            Dim groupElement As UIElement
            Dim groupHeaderUIElement As UltraExplorerBarGroupHeaderUIElement

#Region "MouseDown Since 5.2.05"


            ' Only left-button presses update lastGroupOrItemToReceiveMouseDown; right or middle
            ' presses leave the previous value as it is.
            If e.Button = MouseButtons.Left Then

                ' Cleared first so a press on empty space, or on a group outside its header,
                ' leaves no stale group or item recorded.
                Me.lastGroupOrItemToReceiveMouseDown = Nothing

                ' An item under the point is recorded even when a group is also found, since the
                ' item lookup takes precedence.
                If item IsNot Nothing Then
                    Me.lastGroupOrItemToReceiveMouseDown = item

                ElseIf group IsNot Nothing Then

                    groupElement = UltraExplorerBarUtility.GetGroupUIElement(group)

                    If groupElement IsNot Nothing Then

                        groupHeaderUIElement = TryCast(groupElement.GetDescendant(GetType(UltraExplorerBarGroupHeaderUIElement)), UltraExplorerBarGroupHeaderUIElement)

                        ' A group is recorded only when the press lands inside its header element;
                        ' a press in the group's body below the header records nothing.
                        If groupHeaderUIElement IsNot Nothing AndAlso groupHeaderUIElement.Rect.Contains(pt) Then

                            Me.lastGroupOrItemToReceiveMouseDown = group

                        End If
                    End If
                End If

            End If

#End Region

            ' If we are in design mode and the pt is over an item, make that
            ' item the active item.
            '
            If Me.IsDesignMode Then
                ' At design time the item is activated if it can be, otherwise the group; an item
                ' that cannot be activated lets the group under it become active instead.
                If item IsNot Nothing AndAlso item.IsActivateable Then
                    Me.ActiveItem = item
                ElseIf group IsNot Nothing AndAlso group.IsActivateable Then
                    Me.ActiveGroup = group
                End If
            End If

            ' UWE331
            ' If we are in edit mode, 
            '
            Dim shouldExitEditMode As Boolean
            ' Any press outside the element being edited ends editing; when no element being
            ' edited is known, editing always ends.
            If Me.IsInEditMode Then
                shouldExitEditMode = True
                If Me.ElementBeingEdited IsNot Nothing Then
                    If Me.ElementBeingEdited.Rect.Contains(pt) Then
                        shouldExitEditMode = False
                    End If
                End If

                If shouldExitEditMode Then
                    Me.ExitEditMode()
                End If
            End If

            ' If ShouldDisplayDefaultContextMenu is true, then set a dummy context 
            ' menu so that the context menu gets displayed.
            '
            If Me.ShouldDisplayDefaultContextMenu Then
                ' The empty menu is installed before the base handles the press, and the flag lets
                ' OnMouseUp remove it afterwards.
                dummyContextMenuIsSet = True
                Me.ContextMenu = New ContextMenu()
            End If

            ' Runs after edit mode and the context menu are settled, so MouseDown handlers see the
            ' updated state.
            MyBase.OnMouseDown(e)
        End Sub
#End Region ' OnMouseDown

#Region "OnMouseUp"
        Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
            ' The Finally block removes the temporary menu even when the base mouse-up handling
            ' throws.
            Try
                MyBase.OnMouseUp(e)
            Finally
                ' The menu is cleared only when the preceding mouse-down installed the temporary
                ' one; the flag is then reset on every mouse-up.
                If dummyContextMenuIsSet Then
                    Me.ContextMenu = Nothing
                End If
                dummyContextMenuIsSet = False
            End Try
        End Sub
#End Region  'OnMouseUp

#Region "OnDoubleClick"
        ' BR04701
        ' Overrode OnDoubleClick to raise the ItemDoubleClick event.
        ' 
        ''' <summary>
        ''' Overridden. Raises the DoubleClick event.
        ''' </summary>
        ''' <param name="e">A EventArgs that contains the event data.</param>
        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs) ' DoubleClick event
            ' The base runs first, so the DoubleClick event is raised even when no ItemDoubleClick
            ' follows.
            MyBase.OnDoubleClick(e)
            ' EventArgs carries no location, so the point comes from the current cursor position
            ' converted to client coordinates.
            Dim pt As Point = Me.PointToClient(System.Windows.Forms.Cursor.Position)

            ' BR17412
            ' Added a way for the Api users to be able to double click on scroll buttons
            ' without the ItemDoubleClick event getting fired.
            '
            ' -------------------------------------------------------------------------
            If Me.IsListbarStyle AndAlso Nothing IsNot Me.UIElement Then
                Dim element As UIElement = Me.UIElement.ElementFromPoint(pt)

                ' In the listbar style, a double-click whose hit element contains a scroll button
                ' element returns early, so double-clicking scroll buttons never raises
                ' ItemDoubleClick.
                If Nothing IsNot element AndAlso Nothing IsNot element.GetDescendant(GetType(ScrollButtonUIElement)) Then
                    Return
                End If
            End If
            ' -------------------------------------------------------------------------

            Dim item As UltraExplorerBarItem = ItemFromPoint(pt)

            ' Only enabled items whose resolved style is StateButton produce ItemDoubleClick;
            ' double-clicks on items of any other style, on disabled items or on empty space
            ' produce nothing beyond the base event.
            If Not item Is Nothing AndAlso item.SettingsResolved.Enabled AndAlso item.SettingsResolved.Style = ItemStyle.StateButton Then
                Me.FireEvent(UltraExplorerBarEventIds.ItemDoubleClick, New ItemEventArgs(item))
            End If

        End Sub
#End Region ' OnDoubleClick

#Region "OnPaint"
        Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
            ' While an animation is pending nothing is painted at all, not even by the base.
            If animationPending Then
                Return
            End If

            ' BR26993
            ' We need to paint properly when animating. PerformNextAnimationStep
            ' takes a PaintEventArgs.
            If Me.IsAnimationActive Then
                ' The tick flag is read and cleared before drawing, so only a paint started by an
                ' animation tick advances animationStepCurrent; paints caused by other
                ' invalidations redraw the current step without moving on.
                Dim previousIsAnimationTickPaint As Boolean = isAnimationTickPaint
                isAnimationTickPaint = False

                ' Pass the PaintEventArgs into this method
                Me.PerformNextAnimationStep(pe)

                ' If we got here via a tick then bump the curstep.
                If  _
                    previousIsAnimationTickPaint Then Me.animationStepCurrent += 1

                ' If we reached the final step then disable the timer and do all the 
                ' cleanup
                If Me.animationStepCurrent > Me.animationStepsTotal Then
                    ' Example with animationStepsTotal of 10: the tick paint that draws step 10
                    ' bumps the counter to 11, and only then does the animation end here, so the
                    ' final step is drawn before the timer stops.
                    Me.AnimationTimer.Enabled = False

                    ' TFS13525 TFS12765
                    ' AnimationCleanup is called before the switch statement.
                    ' 
                    Me.AnimationCleanup()

                    ' BR31832
                    DrawUtility.EndGraphicsCaching()

                    ' Cleanup specific to the animation type runs after the general cleanup and
                    ' the end of graphics caching, so it works on the final, uncached state.
                    Select Case Me.animationType
                        Case  _
                            AnimationTypes.ListbarSlideDown, _
                            AnimationTypes.ListbarSlideUp
                            Me.PerformListbarPostAnimationTasks()

                            ' Set the container control's visiblity back to true
                            Me.SelectedGroup.SetContainerControlVisibleStatus(True)
                            Exit Select

                        Case  _
                            AnimationTypes.ExplorerBarCollapse, _
                            AnimationTypes.ExplorerBarExpand
                            ' When the animation changed the scrollbars setting, the original
                            ' value is restored and group positions are marked dirty so the layout
                            ' is recomputed with it.
                            If Me.animationScrollbarsValueChanged Then
                                Me.scrollbars = Me.animationScrollbarsValueOriginal

                                Me.VisibleGroupsManager.GroupPositionsDirty = True
                            End If

                            Me.PerformExplorerBarPostAnimationTasks(Me.animationGroup)

                            ' Reset the value
                            If Me.animationGroup.IsControlContainer Then
                                ' Container-control resizes for the animated group were ignored
                                ' during the animation; they are honored again from here on.
                                Me.animationGroup.IgnoreContainerControlResize = False
                            End If
                            Exit Select

                        ' No type-specific work is needed when no animation type was set.
                        Case AnimationTypes.None
                            Exit Select
                    End Select

                    ' Reset the animation type
                    Me._animationType = AnimationTypes.None

                    ' Bump the version of the ui
                    ' 
                    Me.ControlUIElement.DirtyChildElements(False)

                    ' Make sure we invalidate this way to avoid asyncrhonous
                    ' painting
                    Me.Invalidate(True)
                    ' The final frame is painted by the base after the type is reset and the
                    ' elements dirtied, so it shows the settled layout rather than an animation
                    ' step.
                    MyBase.OnPaint(pe)

                    ' Process the queued up animation requests.
                    ' 
                    If Me.animationQueuedExpandCollapseRequests.Count > 0 Then
                        ' At most one queued expand/collapse request starts per finished
                        ' animation; any others stay queued until that animation in turn
                        ' completes.
                        Dim group As UltraExplorerBarGroup = TryCast(Me.animationQueuedExpandCollapseRequests.Pop(), UltraExplorerBarGroup)
                        If group IsNot Nothing Then
                            Me.AnimateGroupExpansion(group)
                        End If
                    End If

                ElseIf  _
                    previousIsAnimationTickPaint AndAlso Me.animationStepCurrent > Me.animationStepsInitial AndAlso Me._animationTimer.Interval = Me.animationIntervalInitial Then
                    ' If the interval is not the final interval and if the cur step is past the
                    ' initial steps, then set the interval to the final interval.
                    Me._animationTimer.Interval = Me.animationIntervalFinal
                End If

                ' Intermediate animation steps return without calling the base paint. The switch
                ' to animationIntervalFinal happens at most once per animation: with
                ' animationStepsInitial of 3, the tick paint that leaves the counter at 4 changes
                ' the interval, and the check fails afterwards because the interval no longer
                ' equals the initial one.
                Return
            End If

            ' UWE347
            ' Added an internal flag to avoid infinite recursion caused when we invalidate the
            ' control in OnPaint.
            ' 
            If Me.hasPainted Then
                ' While _hasPainted is True, paints skip the layout pass and go straight to the
                ' base painting, which also covers paints triggered during the pass below.
                MyBase.OnPaint(pe)
                Return
            End If

            ' The flag is set for the duration of the pass so any paint raised inside it takes the
            ' short path above.
            Try
                ' UWE952 UWE953
                ' Moved this property to the Control's UI element.
                '
                Me._hasPainted = True
                ' BR22121
                ' Added VerifyVisibleGroups method to UltraExplorerBarVisibleGroupsManager
                ' class that verifies the visible groups depending on what the current style
                ' and other settings are.
                ' 
                Me.VisibleGroupsManager.VerifyVisibleGroups()

                ' BR08513, BR27491
                ' Children that are not visible are not dirtied, since dirtying them causes
                ' them to be disposed.
                ' Dirty the children so that the layout of things happen prior to the invalidation
                Me.ControlUIElement.DirtyChildElements(False)
                ' Passing True makes the verification include descendants, so the whole element
                ' tree is laid out before the base paints it.
                Me.ControlUIElement.VerifyChildElements(True)

            Finally

                ' Clearing the flag in Finally means that if the layout pass throws, the next
                ' paint runs the pass again instead of only painting.
                Me._hasPainted = False
            End Try

            MyBase.OnPaint(pe)

            ' Set again after painting, so the following paints take the short path until the flag
            ' is cleared.
            Me._hasPainted = True
        End Sub
#End Region ' OnPaint

#Region "OnResize"
        Protected Overrides Sub OnResize(ByVal eventArgs As System.EventArgs)
            ' The base runs first, so the Resize event fires before the layout is marked dirty.
            MyBase.OnResize(eventArgs)

            ' Marked dirty unconditionally, even before the UI element exists, so group positions
            ' are recomputed whenever the layout next runs.
            Me.VisibleGroupsManager.GroupPositionsDirty = True
            ' BR22121
            ' 
            If Me.UIElement IsNot Nothing Then
                ' Visible groups are recomputed for the new size and the child elements dirtied,
                ' without descendants, before the scrollbar metrics are reset.
                Me.VisibleGroupsManager.VisibleGroupsDirty = True
                Me.VisibleGroupsManager.VerifyVisibleGroups()
                Me.UIElement.DirtyChildElements(False)
            End If


            ' reset the scrollbar info
            Me.ResetScrollbarMetrics()

            ' BR25431
            '
            If Me.UIElement IsNot Nothing Then
                ' Visible groups are verified a second time after the scrollbar metrics reset, so
                ' this pass uses the refreshed metrics.
                Me.VisibleGroupsManager.VisibleGroupsDirty = True
                Me.VisibleGroupsManager.VerifyVisibleGroups()
            End If


            ' Reselect the checked item since when the control is resized, the checked item is apt
            ' to go out of view. Keeping in the spirit of keeping it "in view" if possible, reselect
            ' so that we highlight the checked item if it is in view any time we get resized.
            ' UWE348
            ' 
            If Me.IsToolboxStyle AndAlso Me.SelectedGroup IsNot Nothing Then
                ' In the toolbox style the selected group is asked to keep its checked item, or
                ' its first item, in view after every resize.
                Me.SelectedGroup.EnsureCheckedItemOrFirstItemVisible()
            End If

            If Me.UIElement IsNot Nothing Then
                ' The final dirtying passes True, so descendants are included as well, unlike the
                ' earlier call in this method.
                Me.UIElement.DirtyChildElements(True)
            End If
        End Sub
#End Region ' Onresize

#Region "ProcessMnemonic"
        ''' <summary>
        ''' Returns True when a group or item mnemonic is handled; otherwise returns False or defers
        ''' to the base, depending on which early check applies.
        ''' </summary>
        Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
            ' When the designer is active, we want to determine if it has focus.
            If Me.DesignMode Then
                Return MyBase.ProcessMnemonic(charCode)
            End If

            ' A control that cannot be selected claims no mnemonics.
            If Not Me.CanSelect Then
                Return False
            End If

            ' Without a UI element there is no layout to search, so the base decides.
            If Me.UIElement Is Nothing Then
                Return MyBase.ProcessMnemonic(charCode)
            End If

            ' if there are no groups then bail
            If Me.Groups.Count = 0 Then
                ' An empty control returns False without consulting the base.
                Return False
            End If

            ' UWE322
            ' Make activateableIndex index from 0 always.
            'DO NOT rely on the UIElement.ChildElements to have all the elements.
            '
            Dim searchStartIndex As Integer = 0
            ' The search begins just after the active group, or after the active item when no
            ' group is active, so repeated presses of one mnemonic cycle through matches.
            If Not Me.ActiveGroup Is Nothing Then
                ' UWE43
                searchStartIndex = Me.ActiveGroup.ActivateableIndex + 1
            ElseIf Not Me.ActiveItem Is Nothing Then
                ' UWE43
                searchStartIndex = Me.ActiveItem.ActivateableIndex + 1
            End If

            ' This is even simpler than the drag-n-drop but still modeled
            ' in a fashoin similar to drag-n-drop.
            '
            Dim loopCount As Integer = 0
            ' The entries are searched circularly, and loopCount caps the visits at the entry
            ' count. Example with 5 entries and the active entry at index 3: the first pass visits
            ' index 4, the second visits 0, 1, 2 and 3, then loopCount reaches 5 and the search
            ' stops, so the active entry is examined last. If the active entry is the last one,
            ' the first pass is empty and the search starts from 0.
            While loopCount < Me.ActivateableGroupsAndItems.Count
                For index As Integer = searchStartIndex To Me.ActivateableGroupsAndItems.Count - 1
                    ' Stops the wrapped pass once every entry has been visited, so no entry is
                    ' checked twice.
                    If loopCount >= Me.ActivateableGroupsAndItems.Count Then
                        Exit For
                    End If

                    loopCount = loopCount + 1
                    Dim group As UltraExplorerBarGroup = TryCast(Me.ActivateableGroupsAndItems(index), UltraExplorerBarGroup)
                    If group IsNot Nothing Then
                        If Control.IsMnemonic(charCode, group.Text) Then
                            ' Focus is taken only when the control does not already have it and
                            ' its resolved setting accepts focus.
                            If Not Me.Focused AndAlso Me.AcceptsFocusResolved Then
                                Try
                                    ' The UI permission is asserted only when this type shares the
                                    ' library's public key; a SecurityException from the focus
                                    ' attempt is swallowed so the mnemonic is still handled.
                                    If DisposableObject.HasSamePublicKey(Me.GetType()) Then
                                        Dim permission As New UIPermission(UIPermissionWindow.AllWindows)
                                        permission.Assert()
                                    End If
                                    ' BR04667
                                    ' Call Focus instead of Select.
                                    '
                                    Me.Focus()
                                Catch ex As System.Security.SecurityException
                                End Try
                            End If

                            ' A match on the group that is already active acts at once: in the
                            ' explorer bar style it toggles expansion, otherwise it selects the
                            ' group.
                            If group Is Me.ActiveGroup Then
                                If Me.IsExplorerBarStyle Then
                                    group.Expanded = Not group.Expanded
                                Else
                                    group.Selected = True
                                End If

                                Return True
                            Else
                                ' Assigning ActiveGroup may not take effect, which the next check
                                ' detects.
                                Me.ActiveGroup = group

                                ' When the group did not become active, nothing happens for it and
                                ' the search moves on to the next entry.
                                If Me.ActiveGroup Is group Then

                                    If Me.IsExplorerBarStyle Then
                                        group.Expanded = Not group.Expanded
                                    Else
                                        group.Selected = True
                                    End If

                                    Return True
                                End If
                            End If
                        End If
                    Else
                        Dim item As UltraExplorerBarItem = TryCast(Me.ActivateableGroupsAndItems(index), UltraExplorerBarItem)
                        If item IsNot Nothing Then
                            If Control.IsMnemonic(charCode, item.Text) Then
                                ' An item that is already active skips activation and goes
                                ' straight to the style-specific action below.
                                If item IsNot Me.ActiveItem Then
                                    ' if we are in explorer bar mode and the group is collapsed then
                                    ' skip the item
                                    If  _
                                        Me.IsExplorerBarStyle AndAlso Not item.Group Is Nothing AndAlso Not item.Group.Expanded Then
                                        ' Skipped entries still count toward loopCount, so items
                                        ' hidden in collapsed groups cannot make the search loop
                                        ' forever.
                                        Continue For
                                    End If

                                    Me.ActiveItem = item

                                    ' If the assignment did not make the item active, the search
                                    ' continues with the next entry.
                                    If Me.ActiveItem IsNot item Then
                                        Continue For
                                    End If
                                End If


                                ' Button items raise ItemClick and state-button items become
                                ' checked; items of any other style are only activated, yet the
                                ' mnemonic still counts as handled.
                                Select Case item.SettingsResolved.Style
                                    Case ItemStyle.Button
                                        Me.FireEvent(UltraExplorerBarEventIds.ItemClick, New ItemEventArgs(item))
                                        Exit Select
                                    Case ItemStyle.StateButton
                                        ' A mnemonic only ever checks a state button; one already
                                        ' checked stays checked.
                                        If item.Checked = False Then
                                            item.Checked = True
                                        End If
                                        Exit Select
                                    Case Else
                                        Exit Select
                                End Select

                                ' Returns after the first match that is acted on, so one key press
                                ' affects at most one group or item.
                                Return True
                            End If
                        End If
                    End If
                Next

                ' Later passes start from the first entry; the while condition ends the loop once
                ' loopCount equals the entry count.
                searchStartIndex = 0
            End While

            ' If the activeItem Is already the end of the list and there is no item whose
            ' mnemonic matches the charCode, then call the base's implementation.
            '
            Return MyBase.ProcessMnemonic(charCode)
        End Function
#End Region ' ProcessMnemonic

#Region "OnEnabledChanged"
        Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
            ' BR10463
            ' We need to alert the UIElements that the Enabled state of the control has changed.
            '
            If Me.UIElement IsNot Nothing Then
                Me.UIElement.DirtyChildElements(True)
            End If

            ' The elements are dirtied before the base runs, so EnabledChanged handlers see the
            ' elements already marked for the new state.
            MyBase.OnEnabledChanged(e)
        End Sub
#End Region ' OnEnabledChanged

#End Region ' Base Class Overrides

    End Class

#End Region ' UltraExplorerBar
End Namespace
