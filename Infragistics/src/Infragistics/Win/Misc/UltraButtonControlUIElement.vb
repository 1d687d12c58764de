' Acts as the borderless root element of an UltraButton, hosting one lazily created
' UltraButtonUIElement that is resized to fill the area inside its borders on every layout pass.
Namespace Infragistics.Win.Misc

    Public Class UltraButtonControlUIElement
        Inherits ControlUIElementBase

        Private _buttonElement As UltraButtonUIElement = Nothing

        Public Sub New(ByVal button As UltraButton)
            MyBase.New(button, button)
        End Sub

        Public ReadOnly Property Button() As UltraButton
            Get
                Return TryCast(Me.Control, UltraButton)
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.None
            End Get
        End Property

        Private ReadOnly Property ButtonElement() As UltraButtonUIElement
            Get
                ' Created on first access and reused afterward, so every layout pass keeps the
                ' same child instance.
                If _buttonElement Is Nothing Then
                    _buttonElement = New UltraButtonUIElement(Me)
                End If

                Return _buttonElement
            End Get
        End Property

        Protected Overrides Sub PositionChildElements()
            ' Clearing first keeps exactly one child, because the same element is re-added below
            ' on each pass.
            Me.ChildElements.Clear()

            Me.ButtonElement.DirtyChildElements(False)
            Me.ButtonElement.Rect = Me.RectInsideBorders

            Me.ChildElements.Add(Me.ButtonElement)
        End Sub
    End Class

End Namespace
