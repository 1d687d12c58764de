' Stand-in for the control vendor's DragManager (Infragistics.Win.UltraWinDock), which is not in the code base: a
' pane dragged by its caption, tab or sliding group button. Written from the callers in UltraWinDock; where the pane
' lands is the code base's own DropLocation (HitTest on each move, ProcessDrop on release).

Namespace Infragistics.Win.UltraWinDock

    Friend Class DragManager
        ''' <summary>How far the mouse moves before a pending drag starts.</summary>
        Private Shared ReadOnly DragSize As Size = SystemInformation.DragSize

        Private _sourcePane As DockablePaneBase
        Private _dragPane As DockablePaneBase
        Private _previousActivePane As DockablePaneBase
        Private _isDragPending As Boolean
        Private _isDragging As Boolean
        Private _startPoint As Point
        Private _control As Control
        Private _dropLocation As DropLocation

        Public ReadOnly Property SourcePane() As DockablePaneBase
            Get
                Return Me._sourcePane
            End Get
        End Property

        Public ReadOnly Property DragPane() As DockablePaneBase
            Get
                Return Me._dragPane
            End Get
        End Property

        Public ReadOnly Property PreviousActivePane() As DockablePaneBase
            Get
                Return Me._previousActivePane
            End Get
        End Property

        Public ReadOnly Property IsDragPending() As Boolean
            Get
                Return Me._isDragPending
            End Get
        End Property

        Public ReadOnly Property IsDragging() As Boolean
            Get
                Return Me._isDragging
            End Get
        End Property

        ''' <summary>
        ''' A left button down on a pane's element makes a drag pending; it starts once the mouse moves further than
        ''' the system drag size. True when the drag is pending.
        ''' </summary>
        Public Function ProcessMouseDown(ByVal element As UIElement, ByVal e As MouseEventArgs) As Boolean
            If e.Button <> MouseButtons.Left OrElse element Is Nothing OrElse element.Control Is Nothing Then Return False
            Dim pane As DockablePaneBase = TryCast(element.GetContext(GetType(DockablePaneBase), True), DockablePaneBase)
            If pane Is Nothing OrElse pane.Manager Is Nothing Then Return False
            If pane.SettingsResolved.AllowDragging = DefaultableBoolean.False Then Return False

            Me.CancelDrag()
            Me._sourcePane = pane
            Me._dragPane = pane
            Me._previousActivePane = pane.Manager.ActivePane
            Me._startPoint = Control.MousePosition
            Me._isDragPending = True
            Me._control = element.Control
            AddHandler Me._control.MouseMove, AddressOf Me.OnControlMouseMove
            AddHandler Me._control.MouseUp, AddressOf Me.OnControlMouseUp
            Return True
        End Function

        Private Sub OnControlMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
            Dim pt As Point = Control.MousePosition
            If Me._isDragPending Then
                If Math.Abs(pt.X - Me._startPoint.X) <= DragSize.Width AndAlso Math.Abs(pt.Y - Me._startPoint.Y) <= DragSize.Height Then Return
                Me._isDragPending = False
                Me._isDragging = True
                Me._dropLocation = New DropLocation(Me._dragPane, 0.5D, 0D)
            End If
            If Me._isDragging Then Me._dropLocation.HitTest()
        End Sub

        Private Sub OnControlMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
            Dim drop As DropLocation = If(Me._isDragging, Me._dropLocation, Nothing)
            Me.EndDrag()
            If drop IsNot Nothing AndAlso drop.HitTest() AndAlso drop.IsValidDropLocation Then drop.ProcessDrop()
        End Sub

        ''' <summary>Ends a pending or running drag without dropping.</summary>
        Public Sub CancelDrag()
            Me.EndDrag()
        End Sub

        Private Sub EndDrag()
            If Me._control IsNot Nothing Then
                RemoveHandler Me._control.MouseMove, AddressOf Me.OnControlMouseMove
                RemoveHandler Me._control.MouseUp, AddressOf Me.OnControlMouseUp
                Me._control = Nothing
            End If
            Me._isDragPending = False
            Me._isDragging = False
            Me._dropLocation = Nothing
            Me._dragPane = Nothing
            Me._sourcePane = Nothing
        End Sub
    End Class

End Namespace
