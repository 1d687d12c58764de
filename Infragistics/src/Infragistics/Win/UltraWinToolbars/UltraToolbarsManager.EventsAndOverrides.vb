' Routes tool keyboard and value notifications first to the handlers registered on the manager and
' then to the tool itself, and declares the manager's public events as custom events whose
' delegates live in the component's shared Events list, each under its own key. Layout refresh is
' deferred: the parameterless DirtyChildElements only sets a flag, and DirtyChildElementsOnIdle,
' which Dispose detaches from Application.Idle, later walks the four dock areas, floating windows
' and popup controls, or hands the request to the MDI parent manager while merged. Property
' changes raised by the manager itself advance a wrapping settings sequence and may force edit
' mode to end and elements to be dirtied. Dispose tears down tools, timers, editors, cursors,
' hooks and MDI links before calling the base. The ActiveMdiChildManager and ActiveTool setters
' enforce the MDI merge rules, and ActiveTool is forwarded to the parent manager while merged.
#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Windows.Forms

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports System.Drawing.Design
Imports System.Drawing
Imports System.Collections.Generic
Imports System.Security.Cryptography
Imports Infragistics.Win.UltraWinToolbars
Imports System.Reflection

#End Region ' Imports

#If Not UNDONE Then

Namespace Infragistics.Win.UltraWinToolbars

    Partial Public Class UltraToolbarsManager
        Inherits UltraComponentControlManagerBase
        Implements Infragistics.Shared.IUltraLicensedComponent
        Implements System.ComponentModel.ISupportInitialize
        Implements IToolsCollectionOwner
        Implements System.ComponentModel.IExtenderProvider
        Implements IMessageFilter
        Implements IImageListProvider
        Implements IPopupItemProvider

#Region "ISupportInitialize Implementation"

#Region "Methods"


#End Region ' Methods


#End Region ' ISupportInitialize Implementation

#Region "UltraToolbarsManager Events"

#Region "ToolKeyDown"
        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Fires when a tool has focus and a 
        ''' key is pressed.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Protected Overridable Sub OnToolKeyDown(ByVal e As ToolKeyEventArgs)

            ' A null argument is rejected up front, because the final step dereferences e.Tool and
            ' would otherwise fail only after the listeners had already run.
            If e Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
            End If

            ' Notify the manager's listeners.
            '
            Dim handler As ToolKeyEventHandler = CType(Me.Events(EVENT_TOOLKEYDOWN), ToolKeyEventHandler)

            ' The lookup in the Events list returns Nothing when no handler was ever attached
            ' under this key, so the call is skipped rather than invoking a null delegate.
            If Not (handler Is Nothing) Then
                handler(Me, e)
            End If

            ' The tool is notified last and receives the same args object the listeners saw, so
            ' anything a listener changed on e is what the tool's own key handling works from.
            e.Tool.OnToolKeyDown(e)
        End Sub

#End Region

#Region "ToolKeyPress"


        ''' <summary>
        ''' Character input follows the same two-stage dispatch as key down: listeners attached to
        ''' the manager's ToolKeyPress event run first, then the tool's own handler, both with the
        ''' same args object.
        ''' </summary>
        Protected Overridable Sub OnToolKeyPress(ByVal e As ToolKeyPressEventArgs)
            ' Checked before anything else, because e.Tool is dereferenced once the listeners have
            ' been notified.
            If e Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
            End If

            ' Reading the delegate from the Events list under EVENT_TOOLKEYPRESS gives the same
            ' combined handler chain that the ToolKeyPress event's AddHandler block built up.
            Dim handler As ToolKeyPressEventHandler = CType(Me.Events(EVENT_TOOLKEYPRESS), ToolKeyPressEventHandler)

            If Not (handler Is Nothing) Then
                handler(Me, e)
            End If
            ' Runs whether or not any listener is attached, so a tool always gets its key press
            ' even on a manager with no subscribers.
            e.Tool.OnToolKeyPress(e)
        End Sub


#End Region

#Region "ToolKeyUp"
        ''' <summary>
        ''' The key-up counterpart of OnToolKeyDown, sharing its ordering: the manager's ToolKeyUp
        ''' listeners first, then the tool.
        ''' </summary>
        Protected Overridable Sub OnToolKeyUp(ByVal e As ToolKeyEventArgs)

            ' A null e is refused before any listener runs, keeping the pair of notifications
            ' all-or-nothing for this check.
            If e Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
            End If

            ' Notify the manager's listeners.
            '
            Dim handler As ToolKeyEventHandler = CType(Me.Events(EVENT_TOOLKEYUP), ToolKeyEventHandler)

            ' No subscribers means the Events lookup yields Nothing, and only the tool hears about
            ' the key release.
            If Not (handler Is Nothing) Then
                handler(Me, e)
            End If

            ' Listeners and tool share one args instance, so state a listener left on it carries
            ' into the tool's handling.
            e.Tool.OnToolKeyUp(e)
        End Sub

#End Region

#Region "ToolValueChanged"


        ''' <summary>
        ''' Value changes use the same order as the key notifications: the ToolValueChanged
        ''' listeners on the manager are called, and then the tool whose value changed.
        ''' </summary>
        Protected Overridable Sub OnToolValueChanged(ByVal e As ToolEventArgs)
            ' The guard comes first because the tool is reached through e.Tool at the end.
            If e Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
            End If

            ' The handler chain is whatever the ToolValueChanged event's AddHandler block stored
            ' under EVENT_TOOLVALUECHANGED.
            Dim handler As ToolEventHandler = CType(Me.Events(EVENT_TOOLVALUECHANGED), ToolEventHandler)

            If Not (handler Is Nothing) Then
                handler(Me, e)
            End If

            ' The tool is told after the listeners, with the args they may already have changed.
            e.Tool.OnToolValueChanged(e)
        End Sub


#End Region


#Region "AfterComponentReset"
        ''' <summary>
        ''' Every event below follows this pattern: AddHandler and RemoveHandler store the delegate
        ''' in the component's Events list under a per-event key, so no delegate field exists per
        ''' event, and RaiseEvent reads the combined delegate back under the same key.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_AfterComponentReset")> _
        Public Custom Event AfterComponentReset As System.EventHandler
            AddHandler(ByVal value As System.EventHandler)
                ' Adding a second delegate under the same key combines it with the one already
                ' stored, so all subscribers are called in the order they were attached.
                Me.Events.AddHandler(EVENT_AFTERCOMPONENTRESET, value)
            End AddHandler
            RemoveHandler(ByVal value As System.EventHandler)
                ' Removing a delegate that was never attached leaves the stored chain as it was.
                Me.Events.RemoveHandler(EVENT_AFTERCOMPONENTRESET, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As System.EventArgs)
                ' The sender is passed through as supplied by the RaiseEvent statement rather than
                ' being forced to Me, so code raising this event chooses what listeners see as the
                ' source.
                Dim handler As System.EventHandler = CType(Me.Events(EVENT_AFTERCOMPONENTRESET), System.EventHandler)
                ' With no subscribers the stored value is Nothing and raising the event does
                ' nothing.
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "AfterCustomizeDialogClosed"
        ''' <summary>
        ''' Stored under EVENT_AFTERCUSTOMIZEDIALOGCLOSED with plain EventArgs, so listeners learn
        ''' only that the dialog closed and get no details about it.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_AfterCustomizeDialogClosed")> _
        Public Custom Event AfterCustomizeDialogClosed As System.EventHandler
            AddHandler(ByVal value As System.EventHandler)
                ' Attached delegates accumulate under the dialog-closed key in the Events list.
                Me.Events.AddHandler(EVENT_AFTERCUSTOMIZEDIALOGCLOSED, value)
            End AddHandler
            RemoveHandler(ByVal value As System.EventHandler)
                Me.Events.RemoveHandler(EVENT_AFTERCUSTOMIZEDIALOGCLOSED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As System.EventArgs)
                ' The cast is safe as long as only EventHandler delegates are ever stored under
                ' this key, which the AddHandler block guarantees.
                Dim handler As System.EventHandler = CType(Me.Events(EVENT_AFTERCUSTOMIZEDIALOGCLOSED), System.EventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "AfterTaskPaneToolSelected"
        ''' <summary>
        ''' Uses the task-pane toolbar handler type, so listeners receive TaskPaneToolbarEventArgs
        ''' after a selection has been made.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_AfterTaskPaneToolSelected")> _
        Public Custom Event AfterTaskPaneToolSelected As TaskPaneToolbarEventHandler
            AddHandler(ByVal value As TaskPaneToolbarEventHandler)
                ' Each subscription is combined into the chain kept under
                ' EVENT_AFTERTASKPANETOOLSELECTED.
                Me.Events.AddHandler(EVENT_AFTERTASKPANETOOLSELECTED, value)
            End AddHandler
            RemoveHandler(ByVal value As TaskPaneToolbarEventHandler)
                Me.Events.RemoveHandler(EVENT_AFTERTASKPANETOOLSELECTED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As TaskPaneToolbarEventArgs)
                ' Reads back the chain that the matching AddHandler block built for this key.
                Dim handler As TaskPaneToolbarEventHandler = CType(Me.Events(EVENT_AFTERTASKPANETOOLSELECTED), TaskPaneToolbarEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "AfterToolActivate"
        ''' <summary>
        ''' A post-activation notification with plain ToolEventArgs, which carry no cancel flag,
        ''' unlike BeforeToolActivate further down.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_AfterToolActivate")> _
        Public Custom Event AfterToolActivate As ToolEventHandler
            AddHandler(ByVal value As ToolEventHandler)
                ' Subscribers are chained under EVENT_AFTERTOOLACTIVATE.
                Me.Events.AddHandler(EVENT_AFTERTOOLACTIVATE, value)
            End AddHandler
            RemoveHandler(ByVal value As ToolEventHandler)
                Me.Events.RemoveHandler(EVENT_AFTERTOOLACTIVATE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ToolEventArgs)
                ' An absent key gives Nothing here, and the If below turns that into a no-op.
                Dim handler As ToolEventHandler = CType(Me.Events(EVENT_AFTERTOOLACTIVATE), ToolEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "AfterToolCloseup"
        ''' <summary>
        ''' Shares ToolDropdownEventHandler with AfterToolDropdown but uses its own key, so the two
        ''' events keep separate subscriber lists.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_AfterToolCloseup")> _
        Public Custom Event AfterToolCloseup As ToolDropdownEventHandler
            AddHandler(ByVal value As ToolDropdownEventHandler)
                ' Stored under EVENT_AFTERTOOLCLOSEUP, which is distinct from the dropdown key.
                Me.Events.AddHandler(EVENT_AFTERTOOLCLOSEUP, value)
            End AddHandler
            RemoveHandler(ByVal value As ToolDropdownEventHandler)
                Me.Events.RemoveHandler(EVENT_AFTERTOOLCLOSEUP, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ToolDropdownEventArgs)
                ' Only delegates added through this event's AddHandler block are stored under this
                ' key.
                Dim handler As ToolDropdownEventHandler = CType(Me.Events(EVENT_AFTERTOOLCLOSEUP), ToolDropdownEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "AfterToolDeactivate"
        ''' <summary>
        ''' The deactivation partner of AfterToolActivate, with the same ToolEventHandler type and a
        ''' separate key.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_AfterToolDeactivate")> _
        Public Custom Event AfterToolDeactivate As ToolEventHandler
            AddHandler(ByVal value As ToolEventHandler)
                ' Subscribers are chained under EVENT_AFTERTOOLDEACTIVATE.
                Me.Events.AddHandler(EVENT_AFTERTOOLDEACTIVATE, value)
            End AddHandler
            RemoveHandler(ByVal value As ToolEventHandler)
                Me.Events.RemoveHandler(EVENT_AFTERTOOLDEACTIVATE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ToolEventArgs)
                ' The combined delegate is called once and invokes every attached handler in turn.
                Dim handler As ToolEventHandler = CType(Me.Events(EVENT_AFTERTOOLDEACTIVATE), ToolEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "AfterToolDragEnd"
        ''' <summary>
        ''' Has a dedicated AfterToolDragEventArgs type, so listeners receive drag-specific data
        ''' after the drag ends.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_AfterToolDragEnd")> _
        Public Custom Event AfterToolDragEnd As AfterToolDragEventHandler
            AddHandler(ByVal value As AfterToolDragEventHandler)
                ' Stored under EVENT_AFTERTOOLDRAGEND.
                Me.Events.AddHandler(EVENT_AFTERTOOLDRAGEND, value)
            End AddHandler
            RemoveHandler(ByVal value As AfterToolDragEventHandler)
                Me.Events.RemoveHandler(EVENT_AFTERTOOLDRAGEND, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As AfterToolDragEventArgs)
                ' The cast matches the AfterToolDragEventHandler type stored by the AddHandler
                ' block.
                Dim handler As AfterToolDragEventHandler = CType(Me.Events(EVENT_AFTERTOOLDRAGEND), AfterToolDragEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "AfterToolDropdown"
        ''' <summary>
        ''' Uses ToolDropdownEventHandler and is the counterpart of the cancelable
        ''' BeforeToolDropdown, whose args type is different.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_AfterToolDropdown")> _
        Public Custom Event AfterToolDropdown As ToolDropdownEventHandler
            AddHandler(ByVal value As ToolDropdownEventHandler)
                ' Stored under EVENT_AFTERTOOLDROPDOWN, separate from the closeup key.
                Me.Events.AddHandler(EVENT_AFTERTOOLDROPDOWN, value)
            End AddHandler
            RemoveHandler(ByVal value As ToolDropdownEventHandler)
                Me.Events.RemoveHandler(EVENT_AFTERTOOLDROPDOWN, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ToolDropdownEventArgs)
                ' A lookup miss returns Nothing and is skipped below.
                Dim handler As ToolDropdownEventHandler = CType(Me.Events(EVENT_AFTERTOOLDROPDOWN), ToolDropdownEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "AfterToolbarReset"
        ''' <summary>
        ''' Uses ToolbarEventArgs, so listeners are told which toolbar was reset, after
        ''' BeforeToolbarReset has had its chance to cancel.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_AfterToolbarReset")> _
        Public Custom Event AfterToolbarReset As ToolbarEventHandler
            AddHandler(ByVal value As ToolbarEventHandler)
                ' Subscribers are chained under EVENT_AFTERTOOLBARRESET.
                Me.Events.AddHandler(EVENT_AFTERTOOLBARRESET, value)
            End AddHandler
            RemoveHandler(ByVal value As ToolbarEventHandler)
                Me.Events.RemoveHandler(EVENT_AFTERTOOLBARRESET, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ToolbarEventArgs)
                ' Reads back the chain stored for the toolbar-reset key.
                Dim handler As ToolbarEventHandler = CType(Me.Events(EVENT_AFTERTOOLBARRESET), ToolbarEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "BeforeComponentReset"
        ''' <summary>
        ''' Uses the framework CancelEventHandler, so handlers can set e.Cancel; this block only
        ''' passes the args on, and what a cancel means is decided by the code that raises the
        ''' event.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_BeforeComponentReset")> _
        Public Custom Event BeforeComponentReset As System.ComponentModel.CancelEventHandler
            AddHandler(ByVal value As System.ComponentModel.CancelEventHandler)
                ' Stored under EVENT_BEFORECOMPONENTRESET.
                Me.Events.AddHandler(EVENT_BEFORECOMPONENTRESET, value)
            End AddHandler
            RemoveHandler(ByVal value As System.ComponentModel.CancelEventHandler)
                Me.Events.RemoveHandler(EVENT_BEFORECOMPONENTRESET, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
                ' Every attached handler sees the same args, so a later handler can see, and undo,
                ' a Cancel set by an earlier one.
                Dim handler As System.ComponentModel.CancelEventHandler = CType(Me.Events(EVENT_BEFORECOMPONENTRESET), System.ComponentModel.CancelEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region ' BeforeComponentReset

#Region "BeforeDisplayCustomizeDialog"
        ''' <summary>
        ''' Has its own args type, which gives listeners a hook before the customize dialog is
        ''' shown.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_BeforeDisplayCustomizeDialog")> _
        Public Custom Event BeforeDisplayCustomizeDialog As BeforeDisplayCustomizeDialogEventHandler
            AddHandler(ByVal value As BeforeDisplayCustomizeDialogEventHandler)
                ' Subscribers are chained under EVENT_BEFOREDISPLAYCUSTOMIZEDIALOG.
                Me.Events.AddHandler(EVENT_BEFOREDISPLAYCUSTOMIZEDIALOG, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeDisplayCustomizeDialogEventHandler)
                Me.Events.RemoveHandler(EVENT_BEFOREDISPLAYCUSTOMIZEDIALOG, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforeDisplayCustomizeDialogEventArgs)
                ' The delegate type stored under this key is
                ' BeforeDisplayCustomizeDialogEventHandler, matching the cast.
                Dim handler As BeforeDisplayCustomizeDialogEventHandler = CType(Me.Events(EVENT_BEFOREDISPLAYCUSTOMIZEDIALOG), BeforeDisplayCustomizeDialogEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region


#Region "BeforeDisplayMoreItemsDialog"
        ''' <summary>
        ''' Shares CancelableToolEventHandler with BeforeToolActivate and BeforeToolDragBegin but
        ''' keeps its own key, so subscribing to one does not subscribe to the others.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_BeforeDisplayMoreItemsDialog")> _
        Public Custom Event BeforeDisplayMoreItemsDialog As CancelableToolEventHandler
            AddHandler(ByVal value As CancelableToolEventHandler)
                ' Stored under EVENT_BEFOREDISPLAYMOREITEMSDIALOG.
                Me.Events.AddHandler(EVENT_BEFOREDISPLAYMOREITEMSDIALOG, value)
            End AddHandler
            RemoveHandler(ByVal value As CancelableToolEventHandler)
                Me.Events.RemoveHandler(EVENT_BEFOREDISPLAYMOREITEMSDIALOG, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As CancelableToolEventArgs)
                ' All attached handlers share one CancelableToolEventArgs instance, so the last
                ' write to its cancel state wins.
                Dim handler As CancelableToolEventHandler = CType(Me.Events(EVENT_BEFOREDISPLAYMOREITEMSDIALOG), CancelableToolEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "BeforeShortcutKeyProcessed"
        ''' <summary>
        ''' Has a dedicated args type, which lets listeners look at a shortcut key before the
        ''' manager acts on it.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_BeforeShortcutKeyProcessed")> _
        Public Custom Event BeforeShortcutKeyProcessed As BeforeShortcutKeyProcessedEventHandler
            AddHandler(ByVal value As BeforeShortcutKeyProcessedEventHandler)
                ' Subscribers are chained under EVENT_BEFORESHORTCUTKEYPROCESSED.
                Me.Events.AddHandler(EVENT_BEFORESHORTCUTKEYPROCESSED, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeShortcutKeyProcessedEventHandler)
                Me.Events.RemoveHandler(EVENT_BEFORESHORTCUTKEYPROCESSED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforeShortcutKeyProcessedEventArgs)
                ' Reads the chain for the shortcut key; Nothing means no listener is attached.
                Dim handler As BeforeShortcutKeyProcessedEventHandler = CType(Me.Events(EVENT_BEFORESHORTCUTKEYPROCESSED), BeforeShortcutKeyProcessedEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event
#End Region

#Region "BeforeTaskPaneToolSelected"
        ''' <summary>
        ''' The "before" partner of AfterTaskPaneToolSelected, with its own args type rather than
        ''' the plain task-pane toolbar args.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_BeforeTaskPaneToolSelected")> _
        Public Custom Event BeforeTaskPaneToolSelected As BeforeTaskPaneToolSelectedEventHandler
            AddHandler(ByVal value As BeforeTaskPaneToolSelectedEventHandler)
                ' Stored under EVENT_BEFORETASKPANETOOLSELECTED.
                Me.Events.AddHandler(EVENT_BEFORETASKPANETOOLSELECTED, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeTaskPaneToolSelectedEventHandler)
                Me.Events.RemoveHandler(EVENT_BEFORETASKPANETOOLSELECTED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforeTaskPaneToolSelectedEventArgs)
                ' The cast matches the BeforeTaskPaneToolSelectedEventHandler type stored for this
                ' key.
                Dim handler As BeforeTaskPaneToolSelectedEventHandler = CType(Me.Events(EVENT_BEFORETASKPANETOOLSELECTED), BeforeTaskPaneToolSelectedEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "BeforeToolActivate"
        ''' <summary>
        ''' A cancelable tool notification raised ahead of activation; AfterToolActivate is the
        ''' non-cancelable follow-up.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_BeforeToolActivate")> _
        Public Custom Event BeforeToolActivate As CancelableToolEventHandler
            AddHandler(ByVal value As CancelableToolEventHandler)
                ' Subscribers are chained under EVENT_BEFORETOOLACTIVATE.
                Me.Events.AddHandler(EVENT_BEFORETOOLACTIVATE, value)
            End AddHandler
            RemoveHandler(ByVal value As CancelableToolEventHandler)
                Me.Events.RemoveHandler(EVENT_BEFORETOOLACTIVATE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As CancelableToolEventArgs)
                ' Handlers run in the order they were attached, each seeing changes made by the
                ' ones before it.
                Dim handler As CancelableToolEventHandler = CType(Me.Events(EVENT_BEFORETOOLACTIVATE), CancelableToolEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "BeforeToolbarListDropdown"
        ''' <summary>
        ''' Has a dedicated args type, so listeners run before the toolbar list drops down.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_BeforeToolbarListDropdown")> _
        Public Custom Event BeforeToolbarListDropdown As BeforeToolbarListDropdownEventHandler
            AddHandler(ByVal value As BeforeToolbarListDropdownEventHandler)
                ' Stored under EVENT_BEFORETOOLBARLISTDROPDOWN.
                Me.Events.AddHandler(EVENT_BEFORETOOLBARLISTDROPDOWN, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeToolbarListDropdownEventHandler)
                Me.Events.RemoveHandler(EVENT_BEFORETOOLBARLISTDROPDOWN, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforeToolbarListDropdownEventArgs)
                ' A missing key gives Nothing and the raise becomes a no-op.
                Dim handler As BeforeToolbarListDropdownEventHandler = CType(Me.Events(EVENT_BEFORETOOLBARLISTDROPDOWN), BeforeToolbarListDropdownEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "BeforeToolbarReset"
        ''' <summary>
        ''' Uses CancelableToolbarEventArgs, so listeners can veto a toolbar reset before
        ''' AfterToolbarReset would follow.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_BeforeToolbarReset")> _
        Public Custom Event BeforeToolbarReset As CancelableToolbarEventHandler
            AddHandler(ByVal value As CancelableToolbarEventHandler)
                ' Subscribers are chained under EVENT_BEFORETOOLBARRESET.
                Me.Events.AddHandler(EVENT_BEFORETOOLBARRESET, value)
            End AddHandler
            RemoveHandler(ByVal value As CancelableToolbarEventHandler)
                Me.Events.RemoveHandler(EVENT_BEFORETOOLBARRESET, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As CancelableToolbarEventArgs)
                ' The cast matches the CancelableToolbarEventHandler type stored for this key.
                Dim handler As CancelableToolbarEventHandler = CType(Me.Events(EVENT_BEFORETOOLBARRESET), CancelableToolbarEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "BeforeToolDragBegin"
        ''' <summary>
        ''' A cancelable tool notification raised ahead of a drag; AfterToolDragEnd uses a different
        ''' args type for the end of the drag.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_BeforeToolDragBegin")> _
        Public Custom Event BeforeToolDragBegin As CancelableToolEventHandler
            AddHandler(ByVal value As CancelableToolEventHandler)
                ' Stored under EVENT_BEFORETOOLDRAGBEGIN.
                Me.Events.AddHandler(EVENT_BEFORETOOLDRAGBEGIN, value)
            End AddHandler
            RemoveHandler(ByVal value As CancelableToolEventHandler)
                Me.Events.RemoveHandler(EVENT_BEFORETOOLDRAGBEGIN, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As CancelableToolEventArgs)
                ' Reads back the drag-begin chain; with no subscribers nothing is called.
                Dim handler As CancelableToolEventHandler = CType(Me.Events(EVENT_BEFORETOOLDRAGBEGIN), CancelableToolEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "BeforeToolDropdown"
        ''' <summary>
        ''' Uses its own BeforeToolDropdownEventArgs rather than the ToolDropdownEventArgs of the
        ''' two "after" dropdown events.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_BeforeToolDropdown")> _
        Public Custom Event BeforeToolDropdown As BeforeToolDropdownEventHandler
            AddHandler(ByVal value As BeforeToolDropdownEventHandler)
                ' Subscribers are chained under EVENT_BEFORETOOLDROPDOWN.
                Me.Events.AddHandler(EVENT_BEFORETOOLDROPDOWN, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeToolDropdownEventHandler)
                Me.Events.RemoveHandler(EVENT_BEFORETOOLDROPDOWN, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforeToolDropdownEventArgs)
                ' The stored delegate type is BeforeToolDropdownEventHandler, matching the cast.
                Dim handler As BeforeToolDropdownEventHandler = CType(Me.Events(EVENT_BEFORETOOLDROPDOWN), BeforeToolDropdownEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "TaskPaneToolResize"
        ''' <summary>
        ''' Listeners receive TaskPaneToolResizeEventArgs describing a task-pane tool resize.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_TaskPaneToolResize")> _
        Public Custom Event TaskPaneToolResize As TaskPaneToolResizeEventHandler
            AddHandler(ByVal value As TaskPaneToolResizeEventHandler)
                ' Stored under EVENT_TASKPANETOOLRESIZE.
                Me.Events.AddHandler(EVENT_TASKPANETOOLRESIZE, value)
            End AddHandler
            RemoveHandler(ByVal value As TaskPaneToolResizeEventHandler)
                Me.Events.RemoveHandler(EVENT_TASKPANETOOLRESIZE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As TaskPaneToolResizeEventArgs)
                ' Nothing is returned when no handler was attached, and the If skips the call.
                Dim handler As TaskPaneToolResizeEventHandler = CType(Me.Events(EVENT_TASKPANETOOLRESIZE), TaskPaneToolResizeEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "TearawayToolbarCreated"
        ''' <summary>
        ''' Listeners receive TearawayToolbarCreatedEventArgs when a tear-away toolbar is created.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_TearawayToolbarCreated")> _
        Public Custom Event TearawayToolbarCreated As TearawayToolbarCreatedEventHandler
            AddHandler(ByVal value As TearawayToolbarCreatedEventHandler)
                ' Subscribers are chained under EVENT_TEARAWAYTOOLBARCREATED.
                Me.Events.AddHandler(EVENT_TEARAWAYTOOLBARCREATED, value)
            End AddHandler
            RemoveHandler(ByVal value As TearawayToolbarCreatedEventHandler)
                Me.Events.RemoveHandler(EVENT_TEARAWAYTOOLBARCREATED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As TearawayToolbarCreatedEventArgs)
                ' The cast matches the TearawayToolbarCreatedEventHandler type stored for this
                ' key.
                Dim handler As TearawayToolbarCreatedEventHandler = CType(Me.Events(EVENT_TEARAWAYTOOLBARCREATED), TearawayToolbarCreatedEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "ToolbarModified"
        ''' <summary>
        ''' Carries ToolbarModifiedEventArgs to listeners when a toolbar is modified.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_ToolbarModified")> _
        Public Custom Event ToolbarModified As ToolbarModifiedEventHandler
            AddHandler(ByVal value As ToolbarModifiedEventHandler)
                ' Stored under EVENT_TOOLBARMODIFIED.
                Me.Events.AddHandler(EVENT_TOOLBARMODIFIED, value)
            End AddHandler
            RemoveHandler(ByVal value As ToolbarModifiedEventHandler)
                Me.Events.RemoveHandler(EVENT_TOOLBARMODIFIED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ToolbarModifiedEventArgs)
                ' Reads back the chain that the matching AddHandler block built.
                Dim handler As ToolbarModifiedEventHandler = CType(Me.Events(EVENT_TOOLBARMODIFIED), ToolbarModifiedEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region ' ToolbarModified

#Region "ToolClick"
        ''' <summary>
        ''' The only event here that uses ToolClickEventArgs; double clicks go through the separate
        ''' ToolDoubleClick event with plain ToolEventArgs.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_ToolClick")> _
        Public Custom Event ToolClick As ToolClickEventHandler
            AddHandler(ByVal value As ToolClickEventHandler)
                ' Subscribers are chained under EVENT_TOOLCLICK.
                Me.Events.AddHandler(EVENT_TOOLCLICK, value)
            End AddHandler
            RemoveHandler(ByVal value As ToolClickEventHandler)
                Me.Events.RemoveHandler(EVENT_TOOLCLICK, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ToolClickEventArgs)
                ' All click handlers share one args instance.
                Dim handler As ToolClickEventHandler = CType(Me.Events(EVENT_TOOLCLICK), ToolClickEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "ToolDoubleClick"
        ''' <summary>
        ''' Has its own key, so click and double-click subscribers are kept apart.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_ToolDoubleClick")> _
        Public Custom Event ToolDoubleClick As ToolEventHandler
            AddHandler(ByVal value As ToolEventHandler)
                ' Stored under EVENT_TOOLDOUBLECLICK.
                Me.Events.AddHandler(EVENT_TOOLDOUBLECLICK, value)
            End AddHandler
            RemoveHandler(ByVal value As ToolEventHandler)
                Me.Events.RemoveHandler(EVENT_TOOLDOUBLECLICK, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ToolEventArgs)
                ' No subscribers means Nothing here and no call.
                Dim handler As ToolEventHandler = CType(Me.Events(EVENT_TOOLDOUBLECLICK), ToolEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "ToolKeyDown"
        ''' <summary>
        ''' Shares the EVENT_TOOLKEYDOWN key with OnToolKeyDown, which reads the same chain directly
        ''' from the Events list and then forwards to the tool.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_ToolKeyDown")> _
        Public Custom Event ToolKeyDown As ToolKeyEventHandler
            AddHandler(ByVal value As ToolKeyEventHandler)
                ' Handlers attached here are exactly the ones OnToolKeyDown invokes.
                Me.Events.AddHandler(EVENT_TOOLKEYDOWN, value)
            End AddHandler
            RemoveHandler(ByVal value As ToolKeyEventHandler)
                Me.Events.RemoveHandler(EVENT_TOOLKEYDOWN, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ToolKeyEventArgs)
                ' Raising through this block calls the listeners only; the tool notification
                ' happens only in OnToolKeyDown.
                Dim handler As ToolKeyEventHandler = CType(Me.Events(EVENT_TOOLKEYDOWN), ToolKeyEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "ToolKeyPress"
        ''' <summary>
        ''' Backs the listener stage of OnToolKeyPress through the shared EVENT_TOOLKEYPRESS key.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_ToolKeyPress")> _
        Public Custom Event ToolKeyPress As ToolKeyPressEventHandler
            AddHandler(ByVal value As ToolKeyPressEventHandler)
                ' Delegates stored here are the ones OnToolKeyPress looks up and calls.
                Me.Events.AddHandler(EVENT_TOOLKEYPRESS, value)
            End AddHandler
            RemoveHandler(ByVal value As ToolKeyPressEventHandler)
                Me.Events.RemoveHandler(EVENT_TOOLKEYPRESS, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ToolKeyPressEventArgs)
                ' Unlike OnToolKeyPress, this raise path does not pass the key press on to the
                ' tool.
                Dim handler As ToolKeyPressEventHandler = CType(Me.Events(EVENT_TOOLKEYPRESS), ToolKeyPressEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "ToolKeyUp"
        ''' <summary>
        ''' Backs the listener stage of OnToolKeyUp through the shared EVENT_TOOLKEYUP key.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_ToolKeyUp")> _
        Public Custom Event ToolKeyUp As ToolKeyEventHandler
            AddHandler(ByVal value As ToolKeyEventHandler)
                ' Delegates stored here are the ones OnToolKeyUp invokes before notifying the
                ' tool.
                Me.Events.AddHandler(EVENT_TOOLKEYUP, value)
            End AddHandler
            RemoveHandler(ByVal value As ToolKeyEventHandler)
                Me.Events.RemoveHandler(EVENT_TOOLKEYUP, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ToolKeyEventArgs)
                ' Raising this directly skips the tool's OnToolKeyUp call, which only OnToolKeyUp
                ' makes.
                Dim handler As ToolKeyEventHandler = CType(Me.Events(EVENT_TOOLKEYUP), ToolKeyEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "ToolValueChanged"
        ''' <summary>
        ''' Backs the listener stage of OnToolValueChanged; both use the EVENT_TOOLVALUECHANGED key.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_E_ToolValueChanged")> _
        Public Custom Event ToolValueChanged As ToolEventHandler
            AddHandler(ByVal value As ToolEventHandler)
                ' Subscribers attached here are called by OnToolValueChanged before the tool is
                ' told.
                Me.Events.AddHandler(EVENT_TOOLVALUECHANGED, value)
            End AddHandler
            RemoveHandler(ByVal value As ToolEventHandler)
                Me.Events.RemoveHandler(EVENT_TOOLVALUECHANGED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ToolEventArgs)
                ' A raise through this block reaches the listeners only, not e.Tool.
                Dim handler As ToolEventHandler = CType(Me.Events(EVENT_TOOLVALUECHANGED), ToolEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#End Region ' UltraToolbarsManager Events

#Region "UltraToolbarsManager Properties"

#Region "About"
        ''' <summary>
        ''' The value is always Nothing; the property exists so the property grid can offer the
        ''' about-dialog editor attached here, and it is hidden from serialization and from
        ''' IntelliSense.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_P_About") _
        , LocalizedCategory("LC_Design") _
        , DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
        , DesignOnly(True) _
        , EditorBrowsable(EditorBrowsableState.Never) _
        , ParenthesizePropertyName(True) _
        , Editor(GetType(Infragistics.Shared.AboutDialogEditor), GetType(UITypeEditor)) _
        > _
        Public ReadOnly Property About() As Object
            Get
                ' There is no state behind the property, so the getter returns Nothing
                ' unconditionally.
                Return Nothing
            End Get
        End Property
#End Region



#Region "License"
        ''' <summary>
        ''' A private, explicit implementation of the licensing interface, so the license is
        ''' reachable only through IUltraLicensedComponent and not as a public member of the
        ''' manager.
        ''' </summary>
        Private ReadOnly Property Infragistics_Shared_IUltraLicensedComponent_License() As Infragistics.Shared.UltraLicense Implements IUltraLicensedComponent.License
            Get
                ' Returns the license field as stored, without checking or creating anything.
                Return license
            End Get
        End Property

#End Region

#End Region ' UltraToolbarsManager Properties

#Region "UltraToolbarsManager NonPublic Methods"

#Region "ChangeControlsEnabledState"
        ''' <summary>
        ''' When the base class changes the enabled state, the manager brings its associated objects
        ''' in line instead of walking child controls itself.
        ''' </summary>
        Protected Overrides Sub ChangeControlsEnabledState()

            Me.SyncAssociatedObjectsEnabledState()

        End Sub
#End Region ' ChangeControlsEnabledState


#Region "ChangeControlsVisibleState"
        ''' <summary>
        ''' Visibility changes are handled the same way as enabled changes, by syncing associated
        ''' objects.
        ''' </summary>
        Protected Overrides Sub ChangeControlsVisibleState()
            Me.SyncAssociatedObjectsVisibleState()
        End Sub
#End Region ' ChangeControlsVisibleState

#Region "DirtyChildElements"


        ''' <summary>
        ''' Only records that a refresh is needed; the real pass runs later in
        ''' DirtyChildElementsOnIdle, so many requests in one burst lead to a single refresh.
        ''' </summary>
        Protected Overrides Sub DirtyChildElements()
            Me.fDirtyChildElements = True

        End Sub

#End Region ' DirtyChildElements

#Region "DirtyChildElementsOnIdle"
        ''' <summary>
        ''' The idle handler turns the pending flag into one full pass and does nothing when no
        ''' request is pending.
        ''' </summary>
        Private Sub DirtyChildElementsOnIdle(ByVal sender As Object, ByVal e As EventArgs)
            If Me.fDirtyChildElements = True Then
                ' The flag is cleared before the pass, so a request made during the pass sets it
                ' again and is handled on the next idle.
                Me.fDirtyChildElements = False
                ' Passing True lets a manager that is merged into an MDI parent hand the work to
                ' the parent.
                DirtyChildElements(True)
            End If
        End Sub


#End Region ' DirtyChildElementsOnIdle


#Region "DirtyChildElements(bool delegateToMdiParent)"

        ''' <summary>
        ''' Performs the actual refresh of every surface the manager draws on: the four dock areas,
        ''' floating toolbar windows and popup controls.
        ''' </summary>
        Private Overloads Sub DirtyChildElements(ByVal delegateToMdiParent As Boolean)
            ' While merged, the parent draws the merged toolbars, so the parent's parameterless
            ' DirtyChildElements is called, which only sets the parent's flag; the parent's own
            ' idle pass does the work, and this manager does none.
            If delegateToMdiParent AndAlso Not (Me.MdiParentManager Is Nothing) AndAlso Me.IsMdiMerged Then
                Me.MdiParentManager.DirtyChildElements()
                Return
            End If

            ' A re-entry guard: if dirtying a child leads back here, the nested call returns at
            ' once instead of starting a second walk.
            If Me.isInDirtyChildElements Then
                Return
            End If

            ' Set before the Try, so the Finally always clears it, including on the early Return
            ' below.
            Me.isInDirtyChildElements = True

            ' The Finally pairs with the graphics caching call and the re-entry flag, so both are
            ' undone even if a child throws.
            Try

                ' Graphics caching spans the whole walk and is always ended in the Finally.
                Win.DrawUtility.BeginGraphicsCaching()

                ' With no dock container, or during BeginUpdate, nothing is dirtied; because the
                ' idle handler has already cleared the pending flag, this request is dropped,
                ' which is why EndUpdate asks for a new one.
                If IsNothing(Me.dockWithinContainer) OrElse Me.IsUpdating Then
                    Return
                End If

                ' The dock areas are kept in a four-slot array indexed 0 to 3, and empty slots are
                ' skipped.
                For i As Integer = 0 To 4 - 1 Step 1
                    If Not Me.dockAreas(i) Is Nothing Then Me.dockAreas(i).DirtyChildElements()
                Next i
                ' Floating windows are optional; when the list exists, each window's elements are
                ' dirtied too.
                If Not Me.floatingWindows Is Nothing Then
                    For Each dwindow As FloatingToolbarWindowBase In Me.floatingWindows
                        dwindow.DirtyChildElements()
                    Next
                End If

                Dim pcControl As PopupControlBase
                ' Popup controls are walked last, after the docked and floating toolbars.
                For Each pcControl In Me.PopupControls

                    ' A popup with no control element is skipped, since both calls below go
                    ' through ControlElement or its menu agent.
                    If pcControl Is Nothing OrElse pcControl.ControlElement Is Nothing Then
                        Continue For
                    End If

                    ' The dropdown size is recalculated before the element is dirtied, so the
                    ' re-layout that follows starts from the new size.
                    pcControl.MenuAgent.RecalculateDropdownSize()
                    pcControl.ControlElement.DirtyChildElements()

                    ' Only the first child control is checked, with an exact type match through
                    ' GetType(), so a subclass of UltraToolbarsDockArea would not match where
                    ' TypeOf would.
                    If pcControl.Controls.Count > 0 AndAlso pcControl.Controls(0).GetType() Is GetType(UltraToolbarsDockArea) Then
                        Dim toolbarDA As UltraToolbarsDockArea = CType(pcControl.Controls(0), UltraToolbarsDockArea)
                        toolbarDA.ControlElement.DirtyChildElements()
                    End If
                Next

            Finally
                ' Ends the caching started before the walk, on every exit path.
                Win.DrawUtility.EndGraphicsCaching()
                ' Cleared last, so a call made during the walk stays blocked until the walk is
                ' over.
                Me.isInDirtyChildElements = False
            End Try

        End Sub

#End Region ' DirtyChildElements(bool delegateToMdiParent)

#Region "Dispose"
        ''' <summary>
        ''' Managed teardown runs only when disposing is True; the base Dispose is called in both
        ''' cases at the very end.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then

                ' Each tool and every instance listed in its SharedProps.ToolInstances is told the
                ' manager is going away, before any of the manager's resources are released.
                If Not Me.tools Is Nothing AndAlso Me.tools.Count > 0 Then
                    Dim tool As ToolBase
                    Dim instance As ToolBase
                    For Each tool In Me.tools
                        ' We need to call an internal method to do any clean up
                        ' necessary in reaction to the ToolbarsManager being disposed.
                        tool.OnToolbarManagerDisposing()
                        For Each instance In tool.SharedProps.ToolInstances
                            instance.OnToolbarManagerDisposing()
                        Next
                    Next
                End If

                ' Disposed through the property and then cleared through the backing field, so a
                ' later read of the property no longer sees the disposed object.
                If Me.quickToolCustomizer IsNot Nothing Then
                    Me.quickToolCustomizer.Dispose()
                    Me._quickToolCustomizer = Nothing
                End If

                ' Called unconditionally, so the DropdownCloseupManager property is expected to
                ' return an object here.
                Me.DropdownCloseupManager.Dispose()

                ' The timer is stopped before its Tick handler is removed, so no tick arrives
                ' during teardown.
                If Not Me.floatingToolbarFadeTimer Is Nothing Then
                    Me.floatingToolbarFadeTimer.Enabled = False
                    RemoveHandler Me.floatingToolbarFadeTimer.Tick, AddressOf OnFloatingToolbarFadeTimer
                    Me.floatingToolbarFadeTimer.Dispose()
                    Me._floatingToolbarFadeTimer = Nothing
                End If

                ' Clears the non-managed active MDI child form before the message filter and MDI
                ' subclassers are removed.
                Me.SetNonManagedActiveMdiChildForm(Nothing)

                ' We need to remove the messages filter so we don't attempt to access
                ' elements that are disposed and pass something to the toolbar manager
                ' and have it try to act on the disposed control
                '
                Me.RemoveMessageFilter()

                ' The unmanaged-code assert is scoped to deactivating the MDI subclassers; any
                ' exception is swallowed so the rest of Dispose still runs.
                Try
                    Dim pp As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
                    pp.Assert()

                    Me.DeactivateMdiSubClassers()

                    System.Security.CodeAccessPermission.RevertAssert()
                Catch
                End Try

                ' A window permission is asserted only around detaching the
                ' user-preference-changed hook, and failures are swallowed for the same reason.
                Try
                    Dim p As New UIPermission(UIPermissionWindow.AllWindows)
                    p.Assert()

                    ' Remove the control from the UserPreferenceChanged event.
                    '
                    Me.DisposeUserPrefChanged()

                    System.Security.CodeAccessPermission.RevertAssert()
                Catch
                End Try

                ' Dispose of the contextMenuUltras collection.
                '
                Dim cmu As ContextMenuUltraData
                ' Each entry's Popup handler is removed before its menu is disposed, and then the
                ' dictionary is cleared and released.
                If Not Me.contextMenuUltras Is Nothing Then
                    Dim entry As DictionaryEntry
                    For Each entry In Me.contextMenuUltras
                        cmu = TryCast(entry.Value, ContextMenuUltraData)
                        If Not cmu Is Nothing AndAlso Not cmu.Menu Is Nothing Then
                            RemoveHandler cmu.Menu.Popup, AddressOf Me.OnContextMenuPopup
                            cmu.Menu.Dispose()
                        End If
                    Next entry
                    Me.contextMenuUltras.Clear()
                    Me._contextMenuUltras = Nothing
                End If


                ' Dispose of the toolbar list menu agent. This should "reset" the
                ' state of all tool links to which popups were attached and cleanup 
                ' as necessary.
                '
                If Not (Me.toolbarListMenuAgent Is Nothing) Then
                    ' Disposing the toolbar list menu agent comes before the bitmap cache and the
                    ' editors are cleared.
                    Me.toolbarListMenuAgent.Dispose()
                    Me._toolbarListMenuAgent = Nothing
                End If

                ' Clear images cache if we added any.
                '
                Me.ClearBitmapCache(True)

                ' Editor events are unhooked before the editor is disposed, so the manager
                ' receives no editor notification from an object that is being destroyed.
                If (Not Me.textEditor Is Nothing) Then
                    UnhookEditorEvents(Me.textEditor)
                    Me.textEditor.Dispose()
                    Me._textEditor = Nothing
                End If

                ' The combo editor follows the same order: unhook, dispose, release.
                If Me.editorWithCombo IsNot Nothing Then
                    UnhookEditorEvents(Me.editorWithCombo)
                    Me.editorWithCombo.Dispose()
                    Me.editorWithCombo = Nothing
                End If


                ' The font editor is handled like the other editors: unhook, dispose, then clear
                ' the backing field.
                If Not Me.fontEditor Is Nothing Then
                    UnhookEditorEvents(Me.fontEditor)
                    Me.fontEditor.Dispose()
                    Me._fontEditor = Nothing
                End If

                ' The tooltip is disposed and its backing field cleared.
                If Not Me.toolTip Is Nothing Then
                    Me.toolTip.Dispose()
                    Me._toolTip = Nothing
                End If

                ' Same order as the fade timer: disable, unhook Tick, dispose, clear.
                If Not Me.toolTipDisplayModeDelayTimer Is Nothing Then
                    Me.toolTipDisplayModeDelayTimer.Enabled = False
                    RemoveHandler Me.toolTipDisplayModeDelayTimer.Tick, AddressOf Me.ToolTipDisplayModeDelayTimerExpired
                    Me.toolTipDisplayModeDelayTimer.Dispose()
                    Me._toolTipDisplayModeDelayTimer = Nothing
                End If

                ' Unhook events if necessary.
                Me.UnhookFormEvents()
                ' Component-change, form and end-init hooks are all removed before the dock
                ' container is unregistered.
                Me.UnhookComponentChangeService()
                Me.UnhookEndInitForm()
                Me.UnhookEndInitUserControl()

                ' The container is unregistered before the field is cleared, because unregistering
                ' needs the container reference.
                If Not Me.dockWithinContainer Is Nothing Then
                    Me.UnregisterDockWithinContainer()
                    Me._dockWithinContainer = Nothing
                End If


                ' Destroy any floating windows.
                '
                Me.DestroyFloatingWindows()

                ' Destroy any Pagers for ToolList tools
                Me.DestroyToolbarPagerControls()

                ' Each customize cursor is created only when needed, so each one is null-checked
                ' and released on its own.
                If Me.customizeToolCopyCursor IsNot Nothing Then
                    Me.customizeToolCopyCursor.Dispose()
                    Me._customizeToolCopyCursor = Nothing
                End If

                If Me.customizeToolMoveCursor IsNot Nothing Then
                    Me.customizeToolMoveCursor.Dispose()
                    Me._customizeToolMoveCursor = Nothing
                End If

                If Me.customizeToolNoDropCursor IsNot Nothing Then
                    Me.customizeToolNoDropCursor.Dispose()
                    Me._customizeToolNoDropCursor = Nothing
                End If

                If Me.customizeToolResizeCursorEW IsNot Nothing Then
                    Me.customizeToolResizeCursorEW.Dispose()
                    Me._customizeToolResizeCursorEW = Nothing
                End If

                If Me.customizeToolResizeCursorNS IsNot Nothing Then
                    Me.customizeToolResizeCursorNS.Dispose()
                    Me._customizeToolResizeCursorNS = Nothing
                End If

                ' Destroy the system menu image.
                '
                If Not Me.systemMenuImage Is Nothing Then
                    ' The system menu image is disposed before its source stream is closed; a GDI+
                    ' image built from a stream needs that stream open for as long as the image
                    ' lives.
                    Me.systemMenuImage.Dispose()
                    Me.systemMenuImage = Nothing
                End If
                ' Closed only after the image that may still read from it has been disposed.
                If Not Me.systemMenuImageStream Is Nothing Then
                    Me.systemMenuImageStream.Close()
                    Me.systemMenuImageStream = Nothing
                End If

                ' The designer host's TransactionClosed handler is removed only if the flag says
                ' it was attached.
                If Me.designerHostTransactionCloseHooked Then
                    Dim host As IDesignerHost = Me.DesignerHost
                    If Not (host Is Nothing) Then
                        RemoveHandler host.TransactionClosed, AddressOf Me.OnDesignerHostTransactionClose
                    End If
                End If

                ' Static events such as the theme-change and idle events would otherwise keep this
                ' manager reachable and call it after disposal.
                RemoveHandler XPThemes.ThemeChanged, AddressOf Me.OnThemeChanged

                ' Stops the deferred refresh pass from running on a disposed manager.
                RemoveHandler Application.Idle, AddressOf Me.DirtyChildElementsOnIdle

                ' Dispose the menuExpandButton2003 object, if any.
                '
                ' The field is read, not the property: the property would build the image first
                ' and throw without Office 2003 colours, so the base Dispose below never ran.
                If Me._menuExpandButton2003 IsNot Nothing Then
                    ' Cleared after disposal, like the other owned resources.
                    Me._menuExpandButton2003.Dispose()
                    Me._menuExpandButton2003 = Nothing
                End If


                'MDI 
                If Me.IsMdiMerged AndAlso Not Me.MdiMergeable Then
                    ' For a merged manager that is not itself mergeable, the child link is cleared
                    ' when one is set; otherwise the parent link is cleared.
                    If Not (Me.ActiveMdiChildManager Is Nothing) Then
                        Me.ActiveMdiChildManager = Nothing
                    ElseIf Not (Me.MdiParentManager Is Nothing) Then
                        Me.MdiParentManager = Nothing
                    End If
                End If
            End If
            ' The base Dispose runs whatever the value of disposing.
            MyBase.Dispose(disposing)
        End Sub

#End Region ' Dispose

#Region "EndUpdate"
        ''' <summary>
        ''' The base call ends the update first, so the refresh requested afterward is no longer
        ''' blocked by IsUpdating.
        ''' </summary>
        Public Overrides Sub EndUpdate(ByVal invalidate As Boolean)
            ' Call the base class version.
            '
            MyBase.EndUpdate(invalidate)

            ' Only when the caller asks for invalidation is a deferred refresh requested;
            ' EndUpdate(False) leaves layout as it is.
            If invalidate Then
                Me.DirtyChildElements()
            End If
        End Sub
#End Region ' EndUpdate

#Region "InvalidateControls"
        ''' <summary>
        ''' Requests a repaint of every surface without marking elements dirty; the re-layout path
        ''' is DirtyChildElements.
        ''' </summary>
        Protected Overrides Sub InvalidateControls()

            ' Invalidate associated controls.
            '
            If Me.dockWithinContainer Is Nothing Then Return

            ' The same four dock-area slots as in DirtyChildElements, with empty slots skipped.
            For i As Integer = 0 To 4 - 1 Step 1
                If Not Me.dockAreas(i) Is Nothing Then Me.dockAreas(i).Invalidate()
            Next

            If Not Me.floatingWindows Is Nothing Then

                ' For floating windows, what gets invalidated is each window's inner dock area.
                Dim window As FloatingToolbarWindowBase
                For Each window In Me.floatingWindows
                    window.DockArea.Invalidate()
                Next
            End If

            ' Pager controls are kept as dictionary values, and each one is repainted.
            If Not Me.toolbarPagerControlsList Is Nothing Then
                For Each pagerControl As Infragistics.Win.Pager.UltraPagerContentControl In Me.toolbarPagerControlsList.Values
                    pagerControl.Invalidate()
                Next
            End If

        End Sub
#End Region ' InvalidateControls


#Region "OnMouseEnterElement"
        ''' <summary>
        ''' The EventManager gate keeps this notification from firing while it is disabled, and the
        ''' in-progress count tells other code that the notification is running.
        ''' </summary>
        Protected Overrides Sub OnMouseEnterElement(ByVal e As Infragistics.Win.UIElementEventArgs)
            If Not EventManager.CanFireEvent(ToolbarEventIds.MouseEnterElement) Then
                Return
            End If
            ' The count goes up before the base call and comes down on both the normal and the
            ' exception path, so it stays balanced.
            EventManager.IncrementInProgress(ToolbarEventIds.MouseEnterElement)
            Try
                ' Any exception from the base is rethrown after the count is lowered, so callers
                ' still see it.
                MyBase.OnMouseEnterElement(e)
            Catch
                EventManager.DecrementInProgress(ToolbarEventIds.MouseEnterElement)
                Throw
            End Try

            ' The normal-path decrement; the Catch block covers only the failure path.
            EventManager.DecrementInProgress(ToolbarEventIds.MouseEnterElement)
        End Sub

        ''' <summary>
        ''' Mirrors OnMouseEnterElement under its own event id, so leave and enter are gated and
        ''' counted separately.
        ''' </summary>
        Protected Overrides Sub OnMouseLeaveElement(ByVal e As Infragistics.Win.UIElementEventArgs)
            If Not EventManager.CanFireEvent(ToolbarEventIds.MouseLeaveElement) Then
                Return
            End If
            ' Incremented only after the gate passes, so a suppressed call never touches the
            ' count.
            EventManager.IncrementInProgress(ToolbarEventIds.MouseLeaveElement)

            Try

                ' A failure in the base is rethrown once the count has been lowered.
                MyBase.OnMouseLeaveElement(e)

            Catch
                EventManager.DecrementInProgress(ToolbarEventIds.MouseLeaveElement)
                Throw
            End Try

            ' Balances the increment on the path that did not throw.
            EventManager.DecrementInProgress(ToolbarEventIds.MouseLeaveElement)
        End Sub
#End Region ' OnMouseLeaveElement

#Region "OnPropertyChanged"
        ''' <summary>
        ''' Only changes whose source is the manager itself are handled here; changes from
        ''' sub-objects go straight to the base.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(ByVal e As Infragistics.Win.PropertyChangedEventArgs)
            If e.ChangeInfo.Source Is Me Then

                ' Select Case True picks the first Case whose test is true, so the two enum types
                ' are told apart by a type test on PropId.
                Select Case True
                    Case TypeOf e.ChangeInfo.PropId Is PropertyIds
                        ' Every manager property change advances the sequence, whether or not it
                        ' is listed below; it wraps from Integer.MaxValue - 1 back to 1, so
                        ' starting at Integer.MaxValue - 2 the next two changes give
                        ' Integer.MaxValue - 1 and then 1.
                        If Me.settingsSequence < Integer.MaxValue - 1 Then
                            Me._settingsSequence += 1
                        Else
                            Me._settingsSequence = 1
                        End If
                        ' Only the listed properties force edit mode to end and dirty the
                        ' elements; any other manager property only advances the sequence.
                        Select Case CType(e.ChangeInfo.PropId, PropertyIds)
                            Case PropertyIds.Appearance,
                                 PropertyIds.Enabled, PropertyIds.GrabHandleStyle, PropertyIds.Style,
                                 PropertyIds.LockToolbars,
                                 PropertyIds.ShowQuickCustomizeButton,
                                 PropertyIds.UseLargeImagesOnToolbar,
                                 PropertyIds.ImageTransparentColor,
                                 PropertyIds.ToolbarSettings,
                                 PropertyIds.DockAreaAppearance, PropertyIds.DockAreaVerticalAppearance


                                ' Exit editmode, after seeing the prop change...
                                ' If the editor is in a dropdown, it may not exit edit mode
                                ' since the manager is a managed control, so force it.
                                '
                                Me.ForceExitEditMode()

                                ' Requests a deferred refresh after edit mode has been left, so
                                ' the refresh does not run with an editor still active.
                                Me.DirtyChildElements()
                        End Select

                    ' Base control property ids dirty elements without ending edit mode first.
                    Case TypeOf e.ChangeInfo.PropId Is UltraControlPropIds
                        Me.DirtyChildElements()
                End Select

            End If

            ' We should always call the base in OnPropertyChanged.
            MyBase.OnPropertyChanged(e)
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' <see cref="Component.Site"/> 
        ''' </summary>
        ''' <seealso cref="Component.Site"/> 
        ''' -----------------------------------------------------------------------------
        Public Overrides Property Site() As ISite
            Get
                ' The getter adds nothing and returns the base site.
                Return MyBase.Site
            End Get
            Set(ByVal value As ISite)
                ' On unsiting, the component-change hook and the dock container are released while
                ' the old site is still in place.
                If value Is Nothing Then
                    Me.UnhookComponentChangeService()

                    Me.UnregisterDockWithinContainer()
                End If
                ' The base site is updated between the teardown for an old site and the
                ' design-time setup for a new one.
                MyBase.Site = value
                ' The rest applies only to design mode.
                If Not value Is Nothing AndAlso value.DesignMode Then
                    ' A host that is not loading means the manager was added after the designer
                    ' finished loading.
                    Dim host As IDesignerHost = TryCast(CType(value, IServiceProvider).GetService(GetType(IDesignerHost)), IDesignerHost)
                    ' In general, getting a reference to another component can
                    ' lead to other objects being deserialized in Design
                    ' mode. Because of this, we need to delay access
                    ' to the Components collection until after the container 
                    ' and its children are in working order.  
                    '
                    If host IsNot Nothing AndAlso Not host.Loading AndAlso host.Container IsNot Nothing AndAlso host.Container.Components.Count > 0 Then
                        ' The first component in the container is used only if it is a
                        ' ContainerControl, and BeginInvoke posts OnManagerAddedAfterLoad to its
                        ' message queue, so the call runs after the current work finishes rather
                        ' than during the Site assignment.
                        Dim cc As ContainerControl = TryCast(host.Container.Components(0), ContainerControl)
                        If cc IsNot Nothing Then
                            cc.BeginInvoke(CType(AddressOf Me.OnManagerAddedAfterLoad, MethodInvoker))
                        End If
                    End If
                End If
            End Set
        End Property
#End Region ' OnPropertyChanged


#Region "ActiveMdiChildManager"
        ''' <summary>
        ''' Links a parent manager to the merged child manager; the setter refuses any pairing in
        ''' which either side is mergeable.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
        , Browsable(False) _
        > _
        Public Property ActiveMdiChildManager() As UltraToolbarsManager
            Get
                ' Returns the stored child link directly, with no MDI delegation, unlike
                ' ActiveTool.
                Return Me.m_activeMdiChildManager
            End Get
            Set(ByVal Value As UltraToolbarsManager)
                ' A manager cannot be its own MDI child.
                If Value Is Me Then
                    Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_119"))
                End If

                ' A mergeable manager plays the child role, so it cannot hold a child of its own.
                If Me._mdiMergeable Then
                    Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_118"))
                End If

                ' The new child must not be mergeable either; Nothing passes this check and is how
                ' the link is cleared.
                If Not Value Is Nothing AndAlso Value.MdiMergeable Then
                    Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_118"))
                End If

                ' Assigning the current child again changes nothing; going through the swap would
                ' unhook its merged tools and its parent link without merging them back.
                If Value Is Me.m_activeMdiChildManager Then
                    ' Returning here leaves the current child's merged tools and parent link
                    ' untouched.
                    Return
                End If

                ' Redraw is switched off for the whole swap and switched back on in the Finally,
                ' even if the swap throws.
                Me.SetRedraw(False)

                Try
                    ' The old child is captured before the internal setter replaces the field.
                    Dim ultraOld As UltraToolbarsManager = Me.m_activeMdiChildManager

                    ' The new child is installed first; the old one is detached afterward.
                    Me.InternalSetActiveMdiChildManager(Value, False)

                    If Not (ultraOld Is Nothing) Then
                        ' The old child's parent link is cleared only if it still points here, so
                        ' a child that has already moved to another parent keeps that link.
                        If ultraOld.MdiParentManager Is Me Then
                            ultraOld.InternalSetMdiParentManager(Nothing)
                        End If
                        ' The old child is fully dirtied so it redraws as a stand-alone manager.
                        ultraOld.DirtyAllElements()
                    End If
                Finally
                    Me.SetRedraw(True)
                End Try
            End Set
        End Property
#End Region ' ActiveMdiChildManager

#Region "ActiveTool"
        ''' <summary>
        ''' The tool that currently has activation; while merged, both getting and setting go to the
        ''' MDI parent manager.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
        , Browsable(False) _
        > _
        Public Property ActiveTool() As ToolBase
            Get
                ' Delegate to the MdiParentManager in an MDI merging scenario.
                '
                If Not Me.MdiParentManager Is Nothing AndAlso Me.IsMdiMerged Then
                    ' While merged the parent owns activation, so the child's own field is not
                    ' read.
                    Return Me.MdiParentManager.ActiveTool
                Else
                    ' Returns the backing field when this manager is not merged.
                    Return Me._activeTool
                End If
            End Get
            Set(ByVal Value As ToolBase)
                ' Delegate to the MdiParentManager in an MDI merging scenario.
                '
                If (Not Me.MdiParentManager Is Nothing AndAlso Me.IsMdiMerged) Then
                    ' Setting is forwarded to the parent under the same merge condition as the
                    ' getter, so both stay consistent.
                    Me.MdiParentManager.ActiveTool = Value
                    Return
                End If



                ' Assigning the current tool again does nothing; clearing with Nothing skips the
                ' checks below and goes straight to the internal setter with its second argument
                ' False.
                If Me._activeTool IsNot Value Then
                    If Not Value Is Nothing Then
                        ' A tool attached to a parent tool of this manager activates that parent
                        ' instead; the recursive set runs every check again for the parent.
                        If Not Value.AttachedParentTool Is Nothing AndAlso Value.AttachedParentTool.ToolbarsManager Is Me Then
                            Me.ActiveTool = Value.AttachedParentTool
                            Return
                        Else
                            ' A tool that belongs to another manager is rejected.
                            If Value.ToolbarsManager IsNot Me Then
                                Throw New ArgumentException(SR.GetString("LE_V2_Exception_96"))
                            End If

                            ' Don't allow setting an inactive instance of a tool as the active tool.
                            '
                            If Value.IsRootTool OrElse Not (Value.InstanceProps IsNot Nothing) Then
                                ' Root tools and instances without instance properties cannot
                                ' become the active tool; the double negative on InstanceProps is
                                ' a plain Is Nothing test.
                                Throw New ArgumentException(SR.GetString("LE_V2_Exception_114"))
                            End If

                            ' The tool instance must have its UIElement initialized,
                            ' otherwise disallow setting the ActiveTool to this instance.
                            '
                            If Value.UIElement Is Nothing Then
                                ' An instance must already have a UI element before it can be
                                ' activated.
                                Throw New ArgumentException(SR.GetString("LE_V2_Exception_50"))
                            End If

                            ' Set the toolbarWithCapture to null when the active tool is being set
                            ' manually.
                            '
                            If Value.OwningToolbarInternal IsNot Me.toolbarWithCapture Then
                                ' Capture is kept only when the new tool sits on the toolbar that
                                ' already has it; otherwise the capture reference is dropped.
                                Me.toolbarWithCapture = Nothing
                            End If
                        End If
                    End If

                    ' Pass in true for activateContainingMdiChildForm. This is important if the activation
                    ' is done via the ActivateTool method or programmatically.
                    '
                    Me.InternalSetActiveTool(Value, Value IsNot Nothing, True)
                End If
            End Set
        End Property
#End Region ' ActiveTool

#Region "AlwaysShowFullMenus"

        ''' <summary>
        ''' A Boolean setting that raises a property-change notification only when its value
        ''' actually changes.
        ''' </summary>
        <LocalizedCategory("LC_Behavior") _
        , LocalizedDescription("LD_UltraToolbarsManager_P_AlwaysShowFullMenus") _
        > _
        Public Property AlwaysShowFullMenus() As Boolean
            Get
                ' Returns the backing field.
                Return Me._alwaysShowFullMenus
            End Get
            Set(ByVal value As Boolean)
                ' Assigning the current value again raises no notification.
                If Me._alwaysShowFullMenus <> value Then
                    Me._alwaysShowFullMenus = value
                    Me.NotifyPropChange(PropertyIds.AlwaysShowFullMenus)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Restores the property to its default value.
        ''' </summary>
        ''' <remarks>The <see cref="ResetAlwaysShowFullMenus"/> method restores the property to its default value by removing the setting.</remarks>
        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetAlwaysShowFullMenus()
            ' Goes through the property setter, so the notification is raised only if the value
            ' was True.
            Me.AlwaysShowFullMenus = False
        End Sub
#End Region ' AlwaysShowFullMenus

#Region "Appearance"

        ''' <summary>
        ''' The getter creates the holder on first use, so reading Appearance never returns null
        ''' from a missing holder.
        ''' </summary>
        <LocalizedCategory("LC_Appearance") _
        , LocalizedDescription("LD_UltraToolbarsManager_P_Appearance") _
        , DesignerSerializationVisibility(DesignerSerializationVisibility.Visible) _
        > _
        Public Property Appearance() As AppearanceBase
            Get
                ' Created once and subscribed once, so SubObjectPropChanged is never hooked twice.
                If Me.appearanceHolder Is Nothing Then
                    Me.appearanceHolder = New AppearanceHolder
                    AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' The holder is pointed at the current Appearances collection on every read, so it
                ' follows a replaced collection.
                Me.appearanceHolder.Collection = Me.Appearances

                ' What is returned is whatever the holder supplies for its current collection.
                Return Me.appearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' If this is the first time we're setting the Appearance
                ' it could be a null reference. In this case, if we 
                ' try to compare the existing Appearance, we'll get a 
                ' NullReference exception, so we need to defer the comparison
                ' until after we check the HasAppearance property.
                '
                If Me.appearanceHolder Is Nothing OrElse Not Me.appearanceHolder.HasAppearance OrElse Value IsNot Me.appearanceHolder.Appearance Then
                    ' The setter creates the holder the same way the getter does when it does not
                    ' exist yet.
                    If Me.appearanceHolder Is Nothing Then
                        Me.appearanceHolder = New AppearanceHolder
                        AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    ' The collection is set before the appearance, so the holder can resolve the
                    ' new value against the current collection.
                    Me.appearanceHolder.Collection = Me.Appearances

                    ' The new value is stored in the holder after its collection has been set.
                    Me.appearanceHolder.Appearance = Value

                    ' Raised only when the value was not already the holder's current appearance,
                    ' or when no appearance existed before.
                    Me.NotifyPropChange(PropertyIds.Appearance)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Checks for an appearance without creating the holder, unlike the Appearance getter.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                ' False when no holder exists or the holder has no appearance.
                Return Not Me.appearanceHolder Is Nothing AndAlso Me.appearanceHolder.HasAppearance
            End Get
        End Property
        ''' <summary>
        ''' Determines whether the Appearance property should be serialized.
        ''' </summary>
        Protected Function ShouldSerializeAppearance() As Boolean
            ' Requires both an existing appearance and the holder's own judgement that it has
            ' something to serialize.
            Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
        End Function

#End Region ' Appearance

#End Region ' UltraToolbarsManager NonPublic Methods

#Region "UltraToolbarsManager Public Methods"

#Region "ISupportInitialize Implementation"

#Region "BeginInit"
#End Region ' BeginInit

#Region "EndInit"
#End Region ' EndInit

#End Region ' ISupportInitialize Implementation


#End Region ' UltraToolbarsManager Public Methods

    End Class

End Namespace

#End If
