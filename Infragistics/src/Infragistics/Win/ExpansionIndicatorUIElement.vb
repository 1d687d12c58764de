Imports System.Drawing.Imaging

Namespace Infragistics.Win
    ''' <summary>
    ''' Provides a base class for an element that contains expansion indicator logic.
    ''' </summary>
    Public Class ExpansionIndicatorUIElement
        Inherits UIElement

        ''' <summary>
        ''' The suggested height/width of the region used by an expansion indicator.
        ''' </summary>
        Public Const PreferredIndicatorSize As Integer = 9

        ''' <summary>
        ''' Used to indicate to the user whether pushing the button 
        ''' will result in an opening of an expansion or closing of an expansion.
        ''' </summary>
        Private isOpenState As Boolean = False

        ''' <summary>
        ''' Creates a new instance of ExpansionIndicatorUIElement
        ''' </summary>
        ''' <param name="parent">The parent of the new element</param>
        Public Sub New(ByVal parent As Infragistics.Win.UIElement)
            MyBase.New(parent)
        End Sub

        ''' <summary>
        ''' The current state of the expansion.
        ''' </summary>
        Public Overridable ReadOnly Property IsOpen() As Boolean
            Get
                ' Only the base field; overrides of IsOpen may ignore it.
                Return Me.isOpenState
            End Get
        End Property

        ''' <summary>
        ''' Invoked to toggle the current expansion state. The default 
        ''' implementation provides no implementation.
        ''' </summary>
        Protected Overridable Sub Toggle()
        End Sub

        ''' <summary>
        ''' Returns true if the expansion indicator can be expanded.
        ''' </summary>
        Protected Overridable ReadOnly Property CanExpand() As Boolean
            Get
                ' The base class always allows expansion.
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Called to draw the background of the image associated with 
        ''' a uielement before it is invoked. Overrides base to do nothing 
        ''' since the foreground method draws the plus/minus.
        ''' </summary>
        ''' <param name="drawParams">Contains parameters used to perform draw operations</param>
        Protected Overrides Sub DrawImageBackground(ByRef drawParams As _
            Infragistics.Win.UIElementDrawParams)
        End Sub

        ''' <summary>
        ''' Called by the framework to provide the ui element with the 
        ''' opportunity to render in a manner consistent with the current 
        ''' theme.
        ''' </summary>
        ''' <param name="drawParams">Contains parameters used to perform draw operations on behalf of the element.</param>
        ''' <returns>Returns true if the draw was performed in a manner consistent with the current theme, false if it wasn't.</returns>
        Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
            ' Uses the themed tree-view indicator; the return value reports whether themed drawing
            ' happened.
            Dim success As Boolean = XPThemes.TreeView.DrawExpansionIndicator(Me.IsOpen, drawParams, Me.Rect, drawParams.InvalidRect)

            Return success
        End Function

        ''' <summary>
        ''' Called to draw the foreground of the uielement. Overridden to draw the plus/minus.
        ''' </summary>
        ''' <param name="drawParams">Contains parameters used to perform draw operations</param>
        Protected Overrides Sub DrawForeground(ByRef drawParams As _
            Infragistics.Win.UIElementDrawParams)
            ' Example: a 7x7 rect inside the borders becomes 5x5. The horizontal line then runs at
            ' Top+2 from Left to Left+4, and the vertical line at Left+2. Right and Bottom are
            ' exclusive, hence the minus one.
            Dim indicatorRect As Rectangle = Me.RectInsideBorders

            ' Shrink it by one to account for margins.
            indicatorRect.Inflate(-1, -1)

            Dim foreColor As Color = drawParams.AppearanceData.GetForeColor(Me.Enabled)

            Dim p As Pen = drawParams.GetPen(DrawCache.PenType.Solid, foreColor)

            drawParams.Graphics.DrawLine(p, indicatorRect.Left, indicatorRect.Top + indicatorRect.Height \ 2, indicatorRect.Right - 1, _
                indicatorRect.Top + indicatorRect.Height \ 2)

            ' Plus when closed, minus when open.
            If Not Me.IsOpen Then
                drawParams.Graphics.DrawLine(p, indicatorRect.Left + indicatorRect.Width \ 2, indicatorRect.Top, indicatorRect.Left _
                    + indicatorRect.Width \ 2, indicatorRect.Bottom - 1)
            End If
        End Sub

        ''' <summary>
        ''' This is called when the user clicks the mouse down on the region
        ''' associated with the element. Overridden to toggle the is-open state.
        ''' </summary>
        ''' <param name="e">Provides information about the mouse event arguments.</param>
        ''' <param name="adjustableArea">Denotes whether the mouse was clicked within the adjustable band of the border.</param>
        ''' <param name="captureMouseForElement">Indicates the element to which mouse input should be directed.</param>
        ''' <returns>Returns a boolean indicating wheter any further action should be 
        ''' taken with regard to this mouse down event.</returns>
        Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            ' Only the left button toggles; other buttons get default handling.
            If e.Button <> MouseButtons.Left Then
                Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
            End If

            If Not Me.IsOpen AndAlso Not Me.CanExpand Then
                Return False
            End If

            ' Flipped before Toggle and Invalidate, so an override of Toggle and the redraw both
            ' see the new state.
            Me.isOpenState = Not Me.isOpenState
            Me.Toggle()
            Me.Invalidate()

            Return False
        End Function

        ''' <summary>
        ''' Invoked to handle a mouse double click event over the element. Does nothing to 
        ''' supress further action with reguard to the mosue event.
        ''' </summary>
        ''' <param name="adjustableArea">Denotes whether the double click was within the adjustable area.</param>
        Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
        End Sub

        ''' <summary>
        ''' Returns the border style of the element. Calculated based 
        ''' on the border style specified by the developer as well as 
        ''' the state of the element.
        ''' </summary>
        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                ' Always Solid; no other border setting is consulted.
                Return UIElementBorderStyle.Solid
            End Get
        End Property
    End Class

End Namespace
