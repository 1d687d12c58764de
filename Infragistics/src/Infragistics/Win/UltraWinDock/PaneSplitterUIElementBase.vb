Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinDock

    ''' <summary>
    ''' Implements the abstract class for a Pane Splitter element. The methods in the <see cref="Infragistics.Win.SplitterUIElement"></see> object are overridden to cover splitters in a DockControl.
    ''' </summary>
    ''' <seealso cref="Infragistics.Win.UltraWinDock.AutoHideSplitterUIElement"></seealso>
    Public MustInherit Class PaneSplitterUIElementBase

        Inherits SplitterUIElement

        ''' <summary>
        ''' The panes resized by this splitter. They are passed to the drag events and checked by
        ''' Adjustable.
        ''' </summary>
        Protected MustOverride ReadOnly Property Panes() As DockablePaneBase()

        ' Overrides the default UIElement constructor
        Protected Sub New(ByVal parent As UIElement, ByVal verticalSplit As Boolean)
            MyBase.New(parent, verticalSplit)
        End Sub

        ''' <summary>
        ''' Returns true if the pane splitter is a vertical splitter bar
        ''' </summary>
        Public ReadOnly Property IsVerticalSplitterBar() As Boolean
            Get
                ' The base constructor turns verticalSplit into left-right support, so a vertical
                ' bar is dragged sideways.
                Return Me.SupportsLeftRightAdjustments
            End Get
        End Property

        ''' <summary>
        ''' Returns information about the points on this object's borders.
        ''' </summary>
        Public Overrides ReadOnly Property BorderSides() As Border3DSide
            Get
                If Me.IsVerticalSplitterBar Then
                    Return Border3DSide.Left Or Border3DSide.Right
                Else
                    Return Border3DSide.Top Or Border3DSide.Bottom
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns the border style of the element.
        ''' </summary>
        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Dim manager As UltraDockManager = Me.UltraDockManager
                If manager IsNot Nothing Then
                    Return manager.BorderStyleSplitterBarsResolved
                End If
                Return MyBase.BorderStyle
            End Get
        End Property

        ''' <summary>
        ''' Reurns the UltraDockManager
        ''' </summary>
        Public ReadOnly Property UltraDockManager() As UltraDockManager
            Get

                ' Needs ControlElement to be set. Returns Nothing when the owning control is not a
                ' dock manager.
                Return TryCast(Me.ControlElement.UltraControl, UltraDockManager)
            End Get
        End Property

        ''' <summary>
        ''' Returns whether a DockablePaneBase is adjustable.
        ''' </summary>
        Public Overrides ReadOnly Property Adjustable() As Boolean


            Get

                ' A null or empty array blocks the drag. So does any pane that is missing,
                ' disposed, without resolved settings, or with AllowResize set to False.
                Dim panesLocal As DockablePaneBase() = Me.Panes

                If panesLocal Is Nothing OrElse panesLocal.Length = 0 Then
                    Return False
                End If

                For Each Pane As DockablePaneBase In panesLocal

                    If Pane Is Nothing OrElse _
                        Pane.Disposed OrElse _
                        Pane.SettingsResolved Is Nothing Then

                        Return False
                    End If

                    If Pane.SettingsResolved.AllowResize = DefaultableBoolean.False Then
                        Return False
                    End If
                Next
                Return panesLocal.Length > 0
            End Get
        End Property

        ''' <summary>
        ''' Initializes the appearance of the element. element colors are resolved through the dockmanager.
        ''' </summary>
        ''' <param name="appearance">
        ''' Structure to fill in with the appearance properties.
        ''' </param>
        ''' <param name="requestedProps">
        ''' Flags that indicate which properties are actually needed.
        ''' </param>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' The manager resolves first, so the base fills only what is still requested. For
            ' example, the base's default BackColor applies only if the manager left BackColor
            ' requested.
            Dim manager As UltraDockManager = Me.UltraDockManager
            If manager IsNot Nothing Then
                Dim orientation As System.Windows.Forms.Orientation = If(Me.IsVerticalSplitterBar = True, System.Windows.Forms.Orientation.Vertical, System.Windows.Forms.Orientation.Horizontal)
                manager.ResolveSplitterBarAppearance(appearance, requestedProps, orientation)
            End If
            MyBase.InitAppearance(appearance, requestedProps)
            requestedProps = requestedProps And Not CType(&H3FFFFFFFFL, AppearancePropFlags)
        End Sub

        ''' <summary>
        ''' Overridden, invert Rectangle used to show the sizes a pane's width will change to.
        ''' </summary>
        ''' <param name="bounds">Rectangle to be inverted</param>
        Protected Overrides Sub InvertRect(ByVal bounds As Rectangle)
            ' FillReversibleFrame works in screen coordinates, so the bounds are converted from
            ' the control's client coordinates. Drawing the same frame again restores the screen.
            bounds = Me.Control.RectangleToScreen(bounds)
            NativeWindowMethods.FillReversibleFrame(bounds, Me.UltraDockManager.GetParent(Me.Control))
        End Sub

        ''' <summary>
        ''' Overridden, invert Rectangle used to show the sizes a pane's width will change to.
        ''' </summary>
        ''' <param name="bounds">Rectangle to be inverted</param>
        Protected Overrides Sub InvertLine(ByVal bounds As Rectangle)
            ' Lines are drawn as the same reversible frame.
            Me.InvertRect(bounds)
        End Sub

        ''' <summary>
        ''' Process a left mouse button down.
        ''' </summary>
        ''' <param name="e">Mouse button args.</param>
        ''' <param name="adjustableArea">Flag whether the mouse pointer is in the adjustable area</param>
        ''' <param name="captureMouseForElement">Implements a 'Wait for some outside event' pattern. If a UI can wait, the UI element should set this parameter to itself indicating that it wants to wait for the mouse-up before performing the action associated with the mouse-down.</param>
        ''' <returns>Whether the message was handled by this method or not.</returns>
        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            If e.Button <> MouseButtons.Left Then
                Return False
            End If

            Dim manager As UltraDockManager = Me.UltraDockManager
            If manager Is Nothing Then
                Return False
            End If

            ' BeforeSplitterDrag fires before the base starts the drag. If it is cancelled, False
            ' is returned and the mouse is not captured.
            Dim args As New CancelablePanesEventArgs(Me.Panes)
            ' use internal invokation so we can cancel the drag.
            manager.FireEvent(Infragistics.Win.UltraWinDock.DockManagerEventIds.BeforeSplitterDrag, args)
            If args.Cancel Then
                Return False
            End If

            Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
        End Function

        ''' <summary>
        ''' Called when an adjustment has been made.
        ''' </summary>
        ''' <param name="delta">Change in point's location that generated the adjustment</param>
        Public Overrides Sub ApplyAdjustment(ByVal delta As Point)
            ' The base ApplyAdjustment is not called, so the rect is not offset and the parent is
            ' not invalidated. Derived classes resize their controls themselves.
            Me.InvokeAfterSplitterDrag()
        End Sub ' ApplyAdjustment

        Private Sub InvokeAfterSplitterDrag()

            Dim manager As UltraDockManager = Me.UltraDockManager
            If manager Is Nothing Then
                Return
            End If

            ' use internal invokation since it's not something a user would cancel
            manager.FireEvent(Infragistics.Win.UltraWinDock.DockManagerEventIds.AfterSplitterDrag, New PanesEventArgs(Me.Panes))
        End Sub ' InvokeAfterSplitterDrag

        ''' <summary>
        ''' Called to invert the outer rectangle and the active rectangle of the adjustable element.
        ''' </summary>
        Public Overrides Sub OnElementAdjustmentAborted()
            MyBase.OnElementAdjustmentAborted()
            ' AfterSplitterDrag also fires after an aborted drag, so handlers get it whether or
            ' not the drag completed.
            Me.InvokeAfterSplitterDrag()
        End Sub
    End Class
End Namespace
