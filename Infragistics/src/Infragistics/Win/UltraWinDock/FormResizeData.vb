' Tracks one interactive resize of a Form from the press, through mouse moves, to the release.
' StartResize records the original bounds, the edge being dragged and the size limits.
' ProcessMouseMove turns each new point into a clamped rectangle through CalculateNewRect, and
' EndResize either applies the final rectangle or restores the original. When the system shows
' window contents while dragging, the form is resized live through UpdateBounds queued with
' BeginInvoke, at most one call pending at a time. Otherwise a reversible outline is drawn and the
' form changes only when the resize ends.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinDock

    ''' <summary>
    ''' Class used to store and manipulate resize data.
    ''' </summary>
    Friend Class FormResizeData

#Region "Private Vars"

        ''' <summary>
        ''' Bounds when the resize started, which a canceled resize restores.
        ''' </summary>
        Private rectOriginalRect As Rectangle = Rectangle.Empty
        ''' <summary>
        ''' Last mouse point accepted, shifted by any clamping. Deltas are measured from this point.
        ''' </summary>
        Private lastPoint As Point = Point.Empty
        ''' <summary>
        ''' The accepted point before lastPoint. CalculateNewRect compares it with the incoming
        ''' point to catch a move back to it.
        ''' </summary>
        Private previousPoint As Point = Point.Empty
        ''' <summary>
        ''' The most recent computed rectangle. The outline is drawn from it, and UpdateBounds
        ''' applies it.
        ''' </summary>
        Private lastRect As Rectangle = Rectangle.Empty
        Private edge As BorderEdge = BorderEdge.None
        ''' <summary>
        ''' Read again by every StartResize, so a change to the system setting takes effect on the
        ''' next resize.
        ''' </summary>
        Private resizeWhileDragging As Boolean = SystemInformation.DragFullWindows
        Private frm As Form = Nothing
        Private resizeInProgress As Boolean = False
        ''' <summary>
        ''' Both limits are replaced by the values passed to StartResize.
        ''' </summary>
        Private minSize As Size = SystemInformation.MinWindowTrackSize
        Private maxSize As Size = SystemInformation.MaxWindowTrackSize
        ''' <summary>
        ''' Result of the pending UpdateBounds call. A new call is queued only after this one has
        ''' completed.
        ''' </summary>
        Private lastAsyncResult As IAsyncResult = Nothing

#End Region

#Region "Constructor"

        Friend Sub New(ByVal frm As Form)
            If frm Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_30"))
            End If

            Me.frm = frm
        End Sub

#End Region

#Region "Private Methods"

        Private Sub DrawReversibleFrame(ByVal oldRect As Rectangle, ByVal newRect As Rectangle)
            ' Outlines are drawn only when the form is not being resized live.
            If resizeWhileDragging Then
                Return
            End If

            NativeWindowMethods.DrawReversibleFrame(newRect, 4, oldRect)
        End Sub

        ''' <summary>
        ''' A point equal to previousPoint returns the last rectangle unchanged and only moves
        ''' previousPoint, leaving lastPoint as it was. Otherwise the delta from lastPoint moves the
        ''' dragged edges. The result is then clamped to the combined limits, and pt is shifted by
        ''' the amount clamped. Example: dragging the bottom edge with height 100, minimum 80,
        ''' lastPoint.Y 500 and pt.Y 470 gives a delta of -30 and a height of 70. The height is
        ''' clamped to 80 and pt.Y becomes 480, so the mouse must move back past 480 before the
        ''' window grows again.
        ''' </summary>
        Private Function CalculateNewRect(ByVal pt As Point) As Rectangle
            If previousPoint = pt Then
                previousPoint = lastPoint
                Return lastRect
            End If

            Dim deltaX As Integer = pt.X - lastPoint.X
            Dim deltaY As Integer = pt.Y - lastPoint.Y
            Dim newRect As Rectangle = lastRect
            Dim sizingBottom As Boolean = False
            Dim sizingRight As Boolean = False

            If deltaX = 0 AndAlso deltaY = 0 Then
                Return lastRect
            End If

            Select Case Me.edge
                Case BorderEdge.Bottom, BorderEdge.BottomLeft, BorderEdge.BottomRight
                    sizingBottom = True
                    newRect.Height += deltaY
                Case BorderEdge.Top, BorderEdge.TopLeft, BorderEdge.TopRight
                    newRect.Y += deltaY
                    newRect.Height -= deltaY
            End Select

            Select Case Me.edge
                Case BorderEdge.Left, BorderEdge.TopLeft, BorderEdge.BottomLeft
                    newRect.X += deltaX
                    newRect.Width -= deltaX
                Case BorderEdge.Right, BorderEdge.TopRight, BorderEdge.BottomRight
                    sizingRight = True
                    newRect.Width += deltaX
            End Select

            Dim minimum As Size = Me.minSize
            Dim maximum As Size = Me.maxSize

            ' The pane limits are combined with the form's own MinimumSize and MaximumSize, and
            ' the stricter value wins. A form maximum of zero imposes no limit.
            If minimum.Width < frm.MinimumSize.Width Then
                minimum.Width = frm.MinimumSize.Width
            End If

            If minimum.Height < frm.MinimumSize.Height Then
                minimum.Height = frm.MinimumSize.Height
            End If

            If maximum.Height > frm.MaximumSize.Height Then
                If frm.MaximumSize.Height > 0 Then
                    maximum.Height = frm.MaximumSize.Height
                End If
            End If

            If maximum.Width > frm.MaximumSize.Width Then
                If frm.MaximumSize.Width > 0 Then
                    maximum.Width = frm.MaximumSize.Width
                End If
            End If

            ' A maximum below the minimum is raised to it, so the minimum wins. A maximum of zero
            ' stays unbounded throughout.
            If maximum.Width < minimum.Width AndAlso maximum.Width > 0 Then
                maximum.Width = minimum.Width
            End If

            If maximum.Height < minimum.Height AndAlso maximum.Height > 0 Then
                maximum.Height = minimum.Height
            End If

            If newRect.Height < minimum.Height Then
                If sizingBottom Then
                    pt.Y += minimum.Height - newRect.Height
                Else
                    ' When the top or left edge is dragged, the rectangle's position moves back by
                    ' the clamped amount, so the opposite edge stays fixed.
                    pt.Y -= minimum.Height - newRect.Height
                    newRect.Y -= minimum.Height - newRect.Height
                End If
                newRect.Height = minimum.Height
            ElseIf newRect.Height > maximum.Height AndAlso maximum.Height > 0 Then
                If sizingBottom Then
                    pt.Y += maximum.Height - newRect.Height
                Else
                    pt.Y -= maximum.Height - newRect.Height
                    newRect.Y -= maximum.Height - newRect.Height
                End If
                newRect.Height = maximum.Height
            End If

            If newRect.Width < minimum.Width Then
                If sizingRight Then
                    pt.X += minimum.Width - newRect.Width
                Else
                    pt.X -= minimum.Width - newRect.Width
                    newRect.X -= minimum.Width - newRect.Width
                End If
                newRect.Width = minimum.Width
            ElseIf newRect.Width > maximum.Width AndAlso maximum.Width > 0 Then
                If sizingRight Then
                    pt.X += maximum.Width - newRect.Width
                Else
                    pt.X -= maximum.Width - newRect.Width
                    newRect.X -= maximum.Width - newRect.Width
                End If
                newRect.Width = maximum.Width
            End If

            ' Records the clamped point, so the next delta starts from where the limit stopped the
            ' edge.
            previousPoint = lastPoint
            lastPoint = pt

            Return newRect
        End Function

        Private Sub UpdateBounds()
            ' Runs on the form's thread through BeginInvoke. It does nothing if the resize ended
            ' before the queued call ran.
            If frm Is Nothing OrElse Not resizeInProgress Then
                Return
            End If

            frm.Bounds = lastRect
            frm.Update()
            ' Processes pending messages so the form repaints at its new size during the drag.
            Application.DoEvents()
        End Sub

        ''' <summary>
        ''' Because of the Conditional attribute, calls to this method are compiled only when
        ''' OUTPUT_RESIZE_DATA is defined.
        ''' </summary>
        <System.Diagnostics.Conditional("OUTPUT_RESIZE_DATA")> _
        Private Sub Output(ByVal message As String, ByVal ParamArray variables() As Object)
        End Sub

#End Region

#Region "Methods"

        Friend Function StartResize(ByVal pt As Point, ByVal edge As BorderEdge, ByVal minSize As Size, ByVal maxSize As Size) As Boolean
            ' A resize still in progress is canceled first, which restores its original bounds. An
            ' edge of None then returns False without starting a new one.
            If resizeInProgress Then
                EndResize(pt, True)
            End If

            If edge = BorderEdge.None Then
                Return False
            End If

            resizeInProgress = True
            Me.edge = edge
            rectOriginalRect = frm.Bounds
            lastRect = rectOriginalRect
            lastPoint = pt
            previousPoint = lastPoint
            Me.maxSize = maxSize
            Me.minSize = minSize
            resizeWhileDragging = SystemInformation.DragFullWindows

            DrawReversibleFrame(Rectangle.Empty, rectOriginalRect)

            Return True
        End Function

        Friend Sub ProcessMouseMove(ByVal pt As Point)
            If Not resizeInProgress Then
                Return
            End If

            ' In live mode, moves made while an UpdateBounds call is pending only update lastRect,
            ' so the queued call applies the latest rectangle.
            Dim newRect As Rectangle = CalculateNewRect(pt)

            DrawReversibleFrame(lastRect, newRect)
            lastRect = newRect

            If resizeWhileDragging Then
                If lastAsyncResult Is Nothing OrElse lastAsyncResult.IsCompleted Then
                    lastAsyncResult = frm.BeginInvoke(New MethodInvoker(AddressOf UpdateBounds))
                End If
            End If
        End Sub

        Friend Sub EndResize(ByVal pt As Point, ByVal canceled As Boolean)
            ' Returns at once when no resize is active. This makes repeated calls harmless, such
            ' as a capture abort followed by a mouse up.
            If Not resizeInProgress Then
                Return
            End If

            DrawReversibleFrame(lastRect, Rectangle.Empty)
            ' The in-progress flag is cleared before the bounds are set, so a queued UpdateBounds
            ' that runs later does nothing.
            resizeInProgress = False

            If canceled Then
                frm.Bounds = rectOriginalRect
                frm.Update()
                Return
            End If

            ' The final rectangle is recomputed from the release point with the same clamping used
            ' during the moves.
            Dim newRect As Rectangle = CalculateNewRect(pt)
            frm.Bounds = newRect
            frm.Update()
        End Sub

#End Region

    End Class 'FormResizeData

End Namespace
