' Stand-in for the control vendor's EditorButton (Infragistics.Win.UltraWinEditors), not in the code base.
' A push button beside an editor's text, with text and appearance; a click raises Click. Written from the callers
' in Infragistics.
Namespace Infragistics.Win.UltraWinEditors

    Public Class EditorButton
        Inherits EditorButtonBase

        Private _text As String = String.Empty

        Public Event Click As EditorButtonEventHandler

        Public Sub New()
        End Sub

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        Public Property Text() As String
            Get
                Return Me._text
            End Get
            Set(ByVal value As String)
                Me._text = If(value, String.Empty)
                Me.NotifyPropChange(EditorButtonPropertyId.Text)
            End Set
        End Property

        Protected Friend Overridable Sub OnClick(ByVal e As EditorButtonEventArgs)
            RaiseEvent Click(Me, e)
        End Sub

        ''' <summary>Clicks the button from code.</summary>
        Public Sub PerformClick()
            If Me.Enabled Then Me.OnClick(New EditorButtonEventArgs(Me, Nothing))
        End Sub

        Protected Overrides Function CalculatePreferredSize(ByVal buttonInfo As EditorButtonInfo) As Size
            Dim size As Size = MyBase.CalculatePreferredSize(buttonInfo)
            If Me._text.Length > 0 Then
                Dim textSize As Size = TextRenderer.MeasureText(Me._text, System.Windows.Forms.Control.DefaultFont)
                size = New Size(Math.Max(size.Width, textSize.Width + 8), size.Height)
            End If
            Return size
        End Function

        Protected Friend Overrides ReadOnly Property UIElementType() As Type
            Get
                Return GetType(EditorButtonUIElement)
            End Get
        End Property

        Protected Friend Overrides Function CreateUIElement(ByVal previousElement As UIElement, ByVal parentElement As UIElement) As UIElement
            Dim element As EditorButtonUIElement = TryCast(previousElement, EditorButtonUIElement)
            If element Is Nothing OrElse element.Parent IsNot parentElement Then element = New EditorButtonUIElement(parentElement, Me)
            element.Button = Me
            Me.SetUIElement(element)
            Return element
        End Function

        Public Overrides Function Clone() As Object
            Dim copy As New EditorButton(Me.Key)
            copy.InitializeFrom(Me)
            Return copy
        End Function

        Protected Friend Overrides Sub InitializeFrom(ByVal button As EditorButtonBase)
            MyBase.InitializeFrom(button)
            Dim source As EditorButton = TryCast(button, EditorButton)
            If source IsNot Nothing Then Me._text = source._text
        End Sub
    End Class

End Namespace
