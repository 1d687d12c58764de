' Stand-in for the control vendor's EditorButtonUIElement (Infragistics.Win.UltraWinEditors), not in the code base.
' The element of an editor button. Written from the callers in Infragistics.
Namespace Infragistics.Win.UltraWinEditors

    ''' <summary>The element of an EditorButton (and of the drop-down and state buttons): a raised button with
    ''' the button's text; a left click is the button's action.</summary>
    Public Class EditorButtonUIElement
        Inherits UIElement

        Private _button As EditorButtonBase
        Private _pressed As Boolean

        Public Sub New(ByVal parent As UIElement, ByVal button As EditorButtonBase)
            MyBase.New(parent)
            Me.Button = button
        End Sub

        Public Property Button() As EditorButtonBase
            Get
                Return Me._button
            End Get
            Set(ByVal value As EditorButtonBase)
                Me._button = value
                Me.PrimaryContext = value
            End Set
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Dim state As StateEditorButton = TryCast(Me._button, StateEditorButton)
                If Me._pressed OrElse (state IsNot Nothing AndAlso state.CheckState = CheckState.Checked) Then Return UIElementBorderStyle.Inset
                Return UIElementBorderStyle.Raised
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me._button IsNot Nothing AndAlso Me._button.HasAppearance Then Me._button.Appearance.MergeData(appearance, requestedProps)
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            Dim text As String = String.Empty
            If TypeOf Me._button Is EditorButton Then text = DirectCast(Me._button, EditorButton).Text
            If TypeOf Me._button Is DropDownEditorButtonBase AndAlso text.Length = 0 Then
                drawParams.DrawArrowIndicator(ScrollButton.Down, Me.RectInsideBorders, New Size(7, 4), Size.Empty, False, True, False)
                Return
            End If
            If text.Length = 0 Then Return
            TextRenderer.DrawText(drawParams.Graphics, text, System.Windows.Forms.Control.DefaultFont, Me.RectInsideBorders, If(Me._button.Enabled, SystemColors.ControlText, SystemColors.GrayText), TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
        End Sub

        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            If e.Button <> MouseButtons.Left OrElse Me._button Is Nothing OrElse Not Me._button.Enabled Then Return False
            Me._pressed = True
            captureMouseForElement = Me
            Me.Invalidate()
            Return True
        End Function

        Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
            If Not Me._pressed Then Return False
            Me._pressed = False
            Me.Invalidate()
            If Me.Rect.Contains(e.X, e.Y) Then
                Dim element As EmbeddableUIElementBase = TryCast(Me.GetAncestor(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
                Dim context As Object = If(element Is Nothing, Nothing, element.OwnerContext)
                If TypeOf Me._button Is DropDownEditorButtonBase Then
                    Dim dropDown As DropDownEditorButtonBase = DirectCast(Me._button, DropDownEditorButtonBase)
                    If dropDown.IsDroppedDown Then dropDown.CloseUp() Else dropDown.DropDown()
                ElseIf TypeOf Me._button Is StateEditorButton Then
                    DirectCast(Me._button, StateEditorButton).ToggleCheckState(context)
                ElseIf TypeOf Me._button Is EditorButton Then
                    DirectCast(Me._button, EditorButton).OnClick(New EditorButtonEventArgs(Me._button, context))
                End If
            End If
            Return True
        End Function
    End Class

End Namespace
