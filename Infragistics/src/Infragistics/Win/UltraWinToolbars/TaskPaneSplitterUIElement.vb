' Lets the user resize a docked task pane toolbar by dragging a splitter bar. The parent
' TaskPaneToolbarUIElement supplies the toolbar. OnElementAdjustmentStart resets the delta
' tracking and calls OnResizeBegin. Each OnNewDeltaX or OnNewDeltaY call then resizes the toolbar
' live through OnNewDelta, and ApplyAdjustment or OnCaptureAborted calls OnResizeEnd.
' GetAdjustmentRange limits the drag using the toolbar's minimum and maximum docked extents and
' the manager's inner docked bounds.
Namespace Infragistics.Win.UltraWinToolbars
    ' Added a splitter ui element that'll allow resizing the taskpane toolbar. 
    '
    Public Class TaskPaneSplitterUIElement
        Inherits SplitterUIElement

        Public Sub New(ByVal taskPaneElement As TaskPaneToolbarUIElement, ByVal vertical As Boolean)
            MyBase.New(taskPaneElement, vertical)
        End Sub

#Region "Private/ Public"
        ''' <summary>
        ''' Returns Nothing when there is no parent element. Otherwise the cast assumes the parent
        ''' is a TaskPaneToolbarUIElement.
        ''' </summary>
        Private ReadOnly Property TaskPaneToolbar() As UltraTaskPaneToolbar
            Get
                Return If(Me.parentElement Is Nothing, Nothing _
                    , DirectCast(Me.parentElement, TaskPaneToolbarUIElement).Toolbar)
            End Get
        End Property
        ''' <summary>
        ''' A bar that adjusts left and right is treated as vertical, which selects the west-east
        ''' sizing cursor.
        ''' </summary>
        Private ReadOnly Property IsVerticalSplitterBar() As Boolean
            Get
                Return Me.SupportsLeftRightAdjustments
            End Get
        End Property


        ''' <summary>
        ''' Holds the cumulative delta already applied during the current drag. Integer.MinValue
        ''' means no delta has been applied yet, and each adjustment start resets it to that value.
        ''' </summary>
        Private lastDelta As Integer = Integer.MinValue

        ''' <summary>
        ''' Deltas arrive cumulative from the drag start, so only the difference from lastDelta is
        ''' added to the extent. A repeated delta, or a missing toolbar, changes nothing.
        ''' </summary>
        Private Sub OnNewDelta(ByVal newDelta As Integer)
            Dim toolbar As UltraTaskPaneToolbar = Me.TaskPaneToolbar
            If toolbar Is Nothing _
                OrElse newDelta = lastDelta _
                Then
                Return
            End If

            Dim extent As Integer = toolbar.InternalDockedContentExtent

            ' TaskPaneToolbars should be the only element that publish this splitter
            ' ui element.
            If toolbar.DockedPosition = DockedPosition.Top _
            OrElse toolbar.DockedPosition = DockedPosition.Left Then
                ' Example: with an extent of 200 docked Left, a first delta of 10 gives 210. A
                ' next delta of 15 adds only 5, giving 215. Docked Right, a first delta of -10
                ' also gives 210.
                extent += newDelta - If(lastDelta = Integer.MinValue, 0, lastDelta)
            Else
                extent -= newDelta - If(lastDelta = Integer.MinValue, 0, lastDelta)
            End If

            lastDelta = newDelta

            ' The dock area is resized and the control updated right away, so the toolbar follows
            ' the mouse during the drag.
            toolbar.DockedContentExtent = extent
            toolbar.DockArea.RefreshDockAreaSize()
            Me.Control.Update()
        End Sub
#End Region

#Region "Overidables"

        ''' <summary>
        ''' Returns True only for Bottom and Right docking, the same positions where OnNewDelta
        ''' subtracts the delta from the extent.
        ''' </summary>
        Protected Overrides ReadOnly Property AdjustForControlPosition() As Boolean
            Get
                Select Case Me.TaskPaneToolbar.DockedPosition
                    Case DockedPosition.Bottom, DockedPosition.Right
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.None
            End Get
        End Property

        ''' <summary>
        ''' No separate drag bar is drawn, because OnNewDelta already resizes the toolbar while
        ''' sizing.
        ''' </summary>
        Protected Overrides ReadOnly Property DrawAdjustmentBarWhileSizing() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The getter reports False whenever the parent is not a task pane toolbar element, has no
        ''' toolbar, or the toolbar's AllowResizeResolved is False, whatever value was set.
        ''' </summary>
        Public Overrides Property Enabled() As Boolean
            Get
                Dim parentUIElement As TaskPaneToolbarUIElement = TryCast(Me.Parent, TaskPaneToolbarUIElement)
                If parentUIElement Is Nothing OrElse _
                    parentUIElement.Toolbar Is Nothing OrElse _
                    Not parentUIElement.Toolbar.AllowResizeResolved Then

                    Return False
                End If

                Return MyBase.Enabled
            End Get

            Set(ByVal value As Boolean)
                MyBase.Enabled = value
            End Set
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' Makes the back color transparent unless the appearance already sets that alpha.
            ' Clearing the flag stops the base method from resolving it again.
            If UltraToolbarsManager.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BackColorAlpha) Then
                appearance.BackColorAlpha = Alpha.Transparent
                requestedProps = requestedProps And Not AppearancePropFlags.BackColorAlpha
            End If

            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        ''' <summary>
        ''' The delta is ignored because the extent was already applied during the drag, so this
        ''' only ends the resize.
        ''' </summary>
        Public Overrides Sub ApplyAdjustment(ByVal delta As System.Drawing.Point)
            If Not Me.TaskPaneToolbar Is Nothing Then
                Me.TaskPaneToolbar.OnResizeEnd()
            End If
        End Sub

        Public Overrides Sub GetAdjustmentRange(ByVal point As System.Drawing.Point, ByRef range As UIElementAdjustmentRangeParams)
            MyBase.GetAdjustmentRange(point, range)

            Dim toolbar As UltraTaskPaneToolbar = Me.TaskPaneToolbar
            Dim mgr As UltraToolbarsManager = If(toolbar Is Nothing, Nothing, toolbar.ToolbarsManager)

            If toolbar Is Nothing OrElse mgr Is Nothing Then
                Return
            End If

            Dim bounds As Rectangle = mgr.InnerDockedControlsBounds

            ' Example for Left docking: with a minimum extent of 50 and a height of 200,
            ' maxDeltaLeft is -150. For Right docking the same values give a maxDeltaRight of 150.
            Select Case toolbar.DockedPosition
                Case DockedPosition.Left
                    range.maxDeltaRight = Math.Min(toolbar.MaximumDockedExtent, bounds.Width)
                    range.maxDeltaLeft = Math.Min(0, toolbar.MinimumDockedExtent - toolbar.Height)

                Case DockedPosition.Right
                    range.maxDeltaLeft = -Math.Min(toolbar.MaximumDockedExtent, bounds.Width)
                    range.maxDeltaRight = Math.Max(0, toolbar.Height - toolbar.MinimumDockedExtent)

                Case DockedPosition.Top
                    range.maxDeltaDown = Math.Min(toolbar.MaximumDockedExtent, bounds.Height)
                    range.maxDeltaUp = Math.Min(0, toolbar.MinimumDockedExtent - toolbar.Height)

                Case DockedPosition.Bottom
                    range.maxDeltaUp = -Math.Min(toolbar.MaximumDockedExtent, bounds.Height)
                    range.maxDeltaDown = Math.Max(0, toolbar.Height - toolbar.MinimumDockedExtent)

            End Select
        End Sub

        Protected Overrides Sub OnElementAdjustmentStart(ByVal isUpDownAdjustment As Boolean, ByVal initialUpDownAdjustmentPointInBottomBorder As Boolean, ByVal isLeftRightAdjustment As Boolean, ByVal initialLeftRightAdjustmentPointInRightBorder As Boolean)
            ' This reset must come first so the first delta of the new drag is applied in full
            ' rather than measured against the previous drag.
            Me.lastDelta = Integer.MinValue

            MyBase.OnElementAdjustmentStart(isUpDownAdjustment, initialUpDownAdjustmentPointInBottomBorder, isLeftRightAdjustment, initialLeftRightAdjustmentPointInRightBorder)
            Me.TaskPaneToolbar.OnResizeBegin()
        End Sub

        Protected Overrides Sub OnNewDeltaX(ByVal newDeltaX As Integer)
            MyBase.OnNewDeltaX(newDeltaX)
            Me.OnNewDelta(newDeltaX)
        End Sub

        Protected Overrides Sub OnNewDeltaY(ByVal newDeltaY As Integer)
            MyBase.OnNewDeltaY(newDeltaY)
            Me.OnNewDelta(newDeltaY)
        End Sub
        Public Overrides Function GetAdjustableCursor(ByVal point As System.Drawing.Point) As Cursor
            If Me.IsVerticalSplitterBar Then
                Return Cursors.SizeWE
            Else
                Return Cursors.SizeNS
            End If
        End Function

        ''' <summary>
        ''' Ending the resize here as well keeps OnResizeBegin paired with OnResizeEnd when mouse
        ''' capture is lost.
        ''' </summary>
        Protected Overrides Sub OnCaptureAborted()
            If Not Me.TaskPaneToolbar Is Nothing Then
                Me.TaskPaneToolbar.OnResizeEnd()
            End If
            MyBase.OnCaptureAborted()
        End Sub

#End Region    ' Overidables


    End Class
End Namespace
