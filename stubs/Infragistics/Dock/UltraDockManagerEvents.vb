' Stand-in part of the dock manager (Infragistics.Win.UltraWinDock.UltraDockManager; the rest is the code base's
' UltraDockManager*.vb): its public events, which no file declares though the files keep their keys (Event*) and
' raise them through FireEvent, and the delegates of its event args (PanesEventArgs.vb). Written from the callers.

Namespace Infragistics.Win.UltraWinDock

    Public Delegate Sub BeforeDockChangeEventHandler(ByVal sender As Object, ByVal e As BeforeDockChangeEventArgs)
    Public Delegate Sub CancelableControlPaneEventHandler(ByVal sender As Object, ByVal e As CancelableControlPaneEventArgs)
    Public Delegate Sub CancelablePaneButtonEventHandler(ByVal sender As Object, ByVal e As CancelablePaneButtonEventArgs)
    Public Delegate Sub CancelablePaneEventHandler(ByVal sender As Object, ByVal e As CancelablePaneEventArgs)
    Public Delegate Sub CancelablePanesEventHandler(ByVal sender As Object, ByVal e As CancelablePanesEventArgs)
    Public Delegate Sub ControlPaneEventHandler(ByVal sender As Object, ByVal e As ControlPaneEventArgs)
    Public Delegate Sub InitializePaneEventHandler(ByVal sender As Object, ByVal e As InitializePaneEventArgs)
    Public Delegate Sub PaneButtonEventHandler(ByVal sender As Object, ByVal e As PaneButtonEventArgs)
    Public Delegate Sub PaneEventHandler(ByVal sender As Object, ByVal e As PaneEventArgs)
    Public Delegate Sub PanesEventHandler(ByVal sender As Object, ByVal e As PanesEventArgs)

    Partial Public Class UltraDockManager

        Public Custom Event AfterDockChange As PaneEventHandler
            AddHandler(ByVal value As PaneEventHandler)
                Me.Events.AddHandler(EventAfterDockChange, value)
            End AddHandler
            RemoveHandler(ByVal value As PaneEventHandler)
                Me.Events.RemoveHandler(EventAfterDockChange, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As PaneEventArgs)
                Dim handler As PaneEventHandler = DirectCast(Me.Events(EventAfterDockChange), PaneEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        Public Custom Event BeforeDockChange As BeforeDockChangeEventHandler
            AddHandler(ByVal value As BeforeDockChangeEventHandler)
                Me.Events.AddHandler(EventBeforeDockChange, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeDockChangeEventHandler)
                Me.Events.RemoveHandler(EventBeforeDockChange, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforeDockChangeEventArgs)
                Dim handler As BeforeDockChangeEventHandler = DirectCast(Me.Events(EventBeforeDockChange), BeforeDockChangeEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        Public Custom Event BeforeDockChangeStart As CancelablePaneEventHandler
            AddHandler(ByVal value As CancelablePaneEventHandler)
                Me.Events.AddHandler(EventBeforeDockChangeStart, value)
            End AddHandler
            RemoveHandler(ByVal value As CancelablePaneEventHandler)
                Me.Events.RemoveHandler(EventBeforeDockChangeStart, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As CancelablePaneEventArgs)
                Dim handler As CancelablePaneEventHandler = DirectCast(Me.Events(EventBeforeDockChangeStart), CancelablePaneEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        Public Custom Event AfterPaneButtonClick As PaneButtonEventHandler
            AddHandler(ByVal value As PaneButtonEventHandler)
                Me.Events.AddHandler(EventAfterPaneButtonClick, value)
            End AddHandler
            RemoveHandler(ByVal value As PaneButtonEventHandler)
                Me.Events.RemoveHandler(EventAfterPaneButtonClick, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As PaneButtonEventArgs)
                Dim handler As PaneButtonEventHandler = DirectCast(Me.Events(EventAfterPaneButtonClick), PaneButtonEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        Public Custom Event BeforePaneButtonClick As CancelablePaneButtonEventHandler
            AddHandler(ByVal value As CancelablePaneButtonEventHandler)
                Me.Events.AddHandler(EventBeforePaneButtonClick, value)
            End AddHandler
            RemoveHandler(ByVal value As CancelablePaneButtonEventHandler)
                Me.Events.RemoveHandler(EventBeforePaneButtonClick, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As CancelablePaneButtonEventArgs)
                Dim handler As CancelablePaneButtonEventHandler = DirectCast(Me.Events(EventBeforePaneButtonClick), CancelablePaneButtonEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        Public Custom Event AfterSplitterDrag As PanesEventHandler
            AddHandler(ByVal value As PanesEventHandler)
                Me.Events.AddHandler(EventAfterSplitterDrag, value)
            End AddHandler
            RemoveHandler(ByVal value As PanesEventHandler)
                Me.Events.RemoveHandler(EventAfterSplitterDrag, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As PanesEventArgs)
                Dim handler As PanesEventHandler = DirectCast(Me.Events(EventAfterSplitterDrag), PanesEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        Public Custom Event BeforeSplitterDrag As CancelablePanesEventHandler
            AddHandler(ByVal value As CancelablePanesEventHandler)
                Me.Events.AddHandler(EventBeforeSplitterDrag, value)
            End AddHandler
            RemoveHandler(ByVal value As CancelablePanesEventHandler)
                Me.Events.RemoveHandler(EventBeforeSplitterDrag, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As CancelablePanesEventArgs)
                Dim handler As CancelablePanesEventHandler = DirectCast(Me.Events(EventBeforeSplitterDrag), CancelablePanesEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        Public Custom Event DoubleClickSplitterBar As PanesEventHandler
            AddHandler(ByVal value As PanesEventHandler)
                Me.Events.AddHandler(EventDoubleClickSplitterBar, value)
            End AddHandler
            RemoveHandler(ByVal value As PanesEventHandler)
                Me.Events.RemoveHandler(EventDoubleClickSplitterBar, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As PanesEventArgs)
                Dim handler As PanesEventHandler = DirectCast(Me.Events(EventDoubleClickSplitterBar), PanesEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        Public Custom Event InitializePane As InitializePaneEventHandler
            AddHandler(ByVal value As InitializePaneEventHandler)
                Me.Events.AddHandler(EventInitializePane, value)
            End AddHandler
            RemoveHandler(ByVal value As InitializePaneEventHandler)
                Me.Events.RemoveHandler(EventInitializePane, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As InitializePaneEventArgs)
                Dim handler As InitializePaneEventHandler = DirectCast(Me.Events(EventInitializePane), InitializePaneEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        Public Custom Event PaneActivate As ControlPaneEventHandler
            AddHandler(ByVal value As ControlPaneEventHandler)
                Me.Events.AddHandler(EventPaneActivate, value)
            End AddHandler
            RemoveHandler(ByVal value As ControlPaneEventHandler)
                Me.Events.RemoveHandler(EventPaneActivate, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ControlPaneEventArgs)
                Dim handler As ControlPaneEventHandler = DirectCast(Me.Events(EventPaneActivate), ControlPaneEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        Public Custom Event PaneDeactivate As ControlPaneEventHandler
            AddHandler(ByVal value As ControlPaneEventHandler)
                Me.Events.AddHandler(EventPaneDeactivate, value)
            End AddHandler
            RemoveHandler(ByVal value As ControlPaneEventHandler)
                Me.Events.RemoveHandler(EventPaneDeactivate, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ControlPaneEventArgs)
                Dim handler As ControlPaneEventHandler = DirectCast(Me.Events(EventPaneDeactivate), ControlPaneEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        Public Custom Event BeforeToggleDockState As CancelablePaneEventHandler
            AddHandler(ByVal value As CancelablePaneEventHandler)
                Me.Events.AddHandler(EventBeforeToggleDockState, value)
            End AddHandler
            RemoveHandler(ByVal value As CancelablePaneEventHandler)
                Me.Events.RemoveHandler(EventBeforeToggleDockState, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As CancelablePaneEventArgs)
                Dim handler As CancelablePaneEventHandler = DirectCast(Me.Events(EventBeforeToggleDockState), CancelablePaneEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        Public Custom Event AfterToggleDockState As PaneEventHandler
            AddHandler(ByVal value As PaneEventHandler)
                Me.Events.AddHandler(EventAfterToggleDockState, value)
            End AddHandler
            RemoveHandler(ByVal value As PaneEventHandler)
                Me.Events.RemoveHandler(EventAfterToggleDockState, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As PaneEventArgs)
                Dim handler As PaneEventHandler = DirectCast(Me.Events(EventAfterToggleDockState), PaneEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        Public Custom Event BeforeShowFlyout As CancelableControlPaneEventHandler
            AddHandler(ByVal value As CancelableControlPaneEventHandler)
                Me.Events.AddHandler(EventBeforeShowFlyout, value)
            End AddHandler
            RemoveHandler(ByVal value As CancelableControlPaneEventHandler)
                Me.Events.RemoveHandler(EventBeforeShowFlyout, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As CancelableControlPaneEventArgs)
                Dim handler As CancelableControlPaneEventHandler = DirectCast(Me.Events(EventBeforeShowFlyout), CancelableControlPaneEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        Public Custom Event AfterHideFlyout As ControlPaneEventHandler
            AddHandler(ByVal value As ControlPaneEventHandler)
                Me.Events.AddHandler(EventAfterHideFlyout, value)
            End AddHandler
            RemoveHandler(ByVal value As ControlPaneEventHandler)
                Me.Events.RemoveHandler(EventAfterHideFlyout, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ControlPaneEventArgs)
                Dim handler As ControlPaneEventHandler = DirectCast(Me.Events(EventAfterHideFlyout), ControlPaneEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        Protected Overridable Sub OnAfterDockChange(ByVal e As PaneEventArgs)
            RaiseEvent AfterDockChange(Me, e)
        End Sub

        Protected Overridable Sub OnBeforeDockChange(ByVal e As BeforeDockChangeEventArgs)
            RaiseEvent BeforeDockChange(Me, e)
        End Sub

        Protected Overridable Sub OnBeforeDockChangeStart(ByVal e As CancelablePaneEventArgs)
            RaiseEvent BeforeDockChangeStart(Me, e)
        End Sub

        Protected Overridable Sub OnAfterPaneButtonClick(ByVal e As PaneButtonEventArgs)
            RaiseEvent AfterPaneButtonClick(Me, e)
        End Sub

        Protected Overridable Sub OnBeforePaneButtonClick(ByVal e As CancelablePaneButtonEventArgs)
            RaiseEvent BeforePaneButtonClick(Me, e)
        End Sub

        Protected Overridable Sub OnAfterSplitterDrag(ByVal e As PanesEventArgs)
            RaiseEvent AfterSplitterDrag(Me, e)
        End Sub

        Protected Overridable Sub OnBeforeSplitterDrag(ByVal e As CancelablePanesEventArgs)
            RaiseEvent BeforeSplitterDrag(Me, e)
        End Sub

        Protected Overridable Sub OnDoubleClickSplitterBar(ByVal e As PanesEventArgs)
            RaiseEvent DoubleClickSplitterBar(Me, e)
        End Sub

        Protected Overridable Sub OnPaneActivate(ByVal e As ControlPaneEventArgs)
            RaiseEvent PaneActivate(Me, e)
        End Sub

        Protected Overridable Sub OnBeforeToggleDockState(ByVal e As CancelablePaneEventArgs)
            RaiseEvent BeforeToggleDockState(Me, e)
        End Sub

        Protected Overridable Sub OnAfterToggleDockState(ByVal e As PaneEventArgs)
            RaiseEvent AfterToggleDockState(Me, e)
        End Sub

        ''' <summary>Raises the event of the id with its args (the args' type matches the event).</summary>
        Friend Sub FireEvent(ByVal id As DockManagerEventIds, ByVal e As EventArgs)
            If Not Me.EventManager.CanFireEvent(id) Then Return
            Me.EventManager.IncrementInProgress(id)
            Try
                Select Case id
                    Case DockManagerEventIds.AfterDockChange : Me.OnAfterDockChange(CType(e, PaneEventArgs))
                    Case DockManagerEventIds.BeforeDockChange : Me.OnBeforeDockChange(CType(e, BeforeDockChangeEventArgs))
                    Case DockManagerEventIds.AfterPaneButtonClick : Me.OnAfterPaneButtonClick(CType(e, PaneButtonEventArgs))
                    Case DockManagerEventIds.BeforePaneButtonClick : Me.OnBeforePaneButtonClick(CType(e, CancelablePaneButtonEventArgs))
                    Case DockManagerEventIds.AfterSplitterDrag : Me.OnAfterSplitterDrag(CType(e, PanesEventArgs))
                    Case DockManagerEventIds.BeforeSplitterDrag : Me.OnBeforeSplitterDrag(CType(e, CancelablePanesEventArgs))
                    Case DockManagerEventIds.DoubleClickSplitterBar : Me.OnDoubleClickSplitterBar(CType(e, PanesEventArgs))
                    Case DockManagerEventIds.InitializePane : Me.OnInitializePane(CType(e, InitializePaneEventArgs))
                    Case DockManagerEventIds.PaneActivate : Me.OnPaneActivate(CType(e, ControlPaneEventArgs))
                    Case DockManagerEventIds.PaneDeactivate : Me.OnPaneDeactivate(CType(e, ControlPaneEventArgs))
                    Case DockManagerEventIds.BeforeToggleDockState : Me.OnBeforeToggleDockState(CType(e, CancelablePaneEventArgs))
                    Case DockManagerEventIds.AfterToggleDockState : Me.OnAfterToggleDockState(CType(e, PaneEventArgs))
                    Case DockManagerEventIds.BeforeShowFlyout : Me.OnBeforeShowFlyout(CType(e, CancelableControlPaneEventArgs))
                    Case DockManagerEventIds.AfterHideFlyout : Me.OnAfterHideFlyout(CType(e, ControlPaneEventArgs))
                End Select
            Finally
                Me.EventManager.DecrementInProgress(id)
            End Try
        End Sub

    End Class

End Namespace
