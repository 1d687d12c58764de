Imports System.Drawing.Imaging

Namespace Infragistics.Win.UltraWinExplorerBar
    ''' <summary>
    ''' Expansion indicator element that expands or collapses a group.
    ''' </summary>
    Public Class GroupExpansionIndicatorUIElement
        Inherits ExpansionIndicatorUIElement

        ''' <summary>
        ''' Creates a new instance of GroupExpansionIndicatorUIElement
        ''' </summary>
        ''' <param name="parent">The parent of the new element</param>
        Public Sub New(ByVal parent As Infragistics.Win.UIElement)
            MyBase.New(parent)
        End Sub

        Friend ReadOnly Property [Group]() As UltraExplorerBarGroup
            Get
                ' Looked up on every access; Nothing when no group is in the element context.
                Return TryCast(Me.GetContext(GetType(UltraExplorerBarGroup), True), UltraExplorerBarGroup)
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether this UIElement is open.
        ''' </summary>
        Public Overrides ReadOnly Property IsOpen() As Boolean
            Get
                ' Follows the group, not the base field. With no group, it reports closed.
                Dim g As UltraExplorerBarGroup = Me.Group
                Return g IsNot Nothing AndAlso g.Expanded
            End Get
        End Property

        Protected Overrides Sub Toggle()
            Dim g As UltraExplorerBarGroup = Me.Group
            ' Without a group, a click does nothing except repaint.
            If g IsNot Nothing Then
                g.Expanded = Not g.Expanded
            End If
        End Sub

        ''' <summary>
        ''' Does not call the base for left clicks, so the base state flag is never flipped. The
        ''' group's Expanded value is the only state.
        ''' </summary>
        Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            If e.Button <> MouseButtons.Left Then
                Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
            End If

            Me.Toggle()
            Me.Invalidate()
            Return False
        End Function

        ''' <summary>
        ''' Invoked to draw the image of the indicator.
        ''' </summary>
        ''' <param name="drawParams">drawParams</param>
        Protected Overrides Sub DrawImage(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            Dim g As UltraExplorerBarGroup = Me.Group
            If g Is Nothing Then
                Return
            End If
            Dim image As Image = g.ExpansionIndicatorImage
            If image IsNot Nothing Then
                ' Fills the whole element Rect, borders included. Nothing is drawn when there is
                ' no group or no image.
                drawParams.DrawImage(image, drawParams.Element.Rect, False, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Suppresses the base plus/minus lines so only the image or themed drawing shows.
        ''' </summary>
        Protected Overrides Sub DrawForeground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' do nothing
        End Sub

        Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
            drawParams.DrawBorders()
        End Sub

    End Class

End Namespace
