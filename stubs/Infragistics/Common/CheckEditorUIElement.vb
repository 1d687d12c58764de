' Stand-in for the control vendor's check editor element (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics.
Namespace Infragistics.Win

    ''' <summary>The element of a CheckEditor: the check box and the text.</summary>
    Public Class CheckEditorUIElement
        Inherits EmbeddableUIElementBase

        Public Sub New(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal editor As EmbeddableEditorBase, ByVal ownerContext As Object)
            MyBase.New(parentElement, owner, editor, ownerContext)
        End Sub

        Private ReadOnly Property CheckEditor() As CheckEditor
            Get
                Return DirectCast(Me.Editor, CheckEditor)
            End Get
        End Property

        Private ReadOnly Property CurrentCheckState() As CheckState
            Get
                If Me.IsInEditMode Then Return Me.CheckEditor.CheckState
                Return CheckEditor.CheckStateFromValue(Me.Owner.GetValue(Me.OwnerContext))
            End Get
        End Property

        Private Function CheckRect() As Rectangle
            Dim rect As Rectangle = Me.RectInsideBorders
            Dim size As Integer = Math.Min(13, rect.Height)
            Dim x As Integer = rect.X + 1
            Select Case Me.CheckEditor.CheckAlign
                Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                    x = rect.Right - size - 1
                Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                    x = rect.X + (rect.Width - size) \ 2
            End Select
            Return New Rectangle(x, rect.Y + (rect.Height - size) \ 2, size, size)
        End Function

        Protected Overrides Sub PositionChildElements()
            Dim old As UIElementsCollection = Me.childElementsCollection
            Me.childElementsCollection = Nothing
            Dim check As Rectangle = Me.CheckRect()
            Dim rect As Rectangle = Me.RectInsideBorders
            Dim text As String = Me.CheckEditor.DataValueToText(Nothing, Me.Owner, Me.OwnerContext)
            If text.Length = 0 Then Return
            Dim textRect As Rectangle
            If check.X > rect.X + 1 Then
                textRect = New Rectangle(rect.X, rect.Y, Math.Max(0, check.X - rect.X - 2), rect.Height)
            Else
                textRect = New Rectangle(check.Right + 3, rect.Y, Math.Max(0, rect.Right - check.Right - 3), rect.Height)
            End If
            Dim textElement As TextUIElement = TryCast(UIElement.ExtractExistingElement(old, GetType(TextUIElement), True), TextUIElement)
            If textElement Is Nothing Then textElement = New TextUIElement(Me, text)
            textElement.Text = text
            textElement.Rect = textRect
            Me.ChildElements.Add(textElement)
        End Sub

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            Dim state As ButtonState = ButtonState.Normal
            Select Case Me.CurrentCheckState
                Case CheckState.Checked
                    state = ButtonState.Checked
                Case CheckState.Indeterminate
                    state = ButtonState.Checked Or ButtonState.Inactive
            End Select
            If Not Me.Enabled Then state = state Or ButtonState.Inactive
            ControlPaint.DrawCheckBox(drawParams.Graphics, Me.CheckRect(), state)
        End Sub

        Private _pressed As Boolean

        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            Me.RaiseMouseDown(e)
            If e.Button <> MouseButtons.Left OrElse Not Me.Enabled Then Return False
            Me._pressed = True
            captureMouseForElement = Me
            Return True
        End Function

        ''' <summary>A click on the element (down and up inside it) moves the check state on.</summary>
        Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
            If Not Me._pressed Then Return False
            Me._pressed = False
            If Not Me.Rect.Contains(e.X, e.Y) Then Return True
            If Not Me.IsInEditMode Then Me.CheckEditor.EnterEditMode(Me)
            If Me.IsInEditMode Then Me.CheckEditor.ToggleCheckState()
            Return True
        End Function
    End Class

End Namespace
