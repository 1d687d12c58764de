' Stand-in for the control vendor's ButtonUIElement (Infragistics.Win), which is not in the code base: a plain
' push button element, with an optional caption drawn in its alignment. Written from the callers in Infragistics.
Namespace Infragistics.Win

    Public Class ButtonUIElement
        Inherits ButtonUIElementBase

        Private _text As String = String.Empty
        Private _textHAlign As HAlign = HAlign.Center
        Private _textVAlign As VAlign = VAlign.Middle

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        ''' <summary>The caption drawn on the button.</summary>
        Public Property Text() As String
            Get
                Return Me._text
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = String.Empty
                If value = Me._text Then Return
                Me._text = value
                Me.Invalidate()
            End Set
        End Property

        Public Property TextHAlign() As HAlign
            Get
                Return Me._textHAlign
            End Get
            Set(ByVal value As HAlign)
                Me._textHAlign = value
            End Set
        End Property

        Public Property TextVAlign() As VAlign
            Get
                Return Me._textVAlign
            End Get
            Set(ByVal value As VAlign)
                Me._textVAlign = value
            End Set
        End Property

        ''' <summary>Draws the caption inside the button's borders, in the resolved fore colour and font.</summary>
        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            MyBase.DrawForeground(drawParams)
            If String.IsNullOrEmpty(Me._text) Then Return
            Dim flags As TextFormatFlags = TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix
            Select Case If(Me._textHAlign = HAlign.Default, HAlign.Center, Me._textHAlign)
                Case HAlign.Left : flags = flags Or TextFormatFlags.Left
                Case HAlign.Right : flags = flags Or TextFormatFlags.Right
                Case Else : flags = flags Or TextFormatFlags.HorizontalCenter
            End Select
            Select Case If(Me._textVAlign = VAlign.Default, VAlign.Middle, Me._textVAlign)
                Case VAlign.Top : flags = flags Or TextFormatFlags.Top
                Case VAlign.Bottom : flags = flags Or TextFormatFlags.Bottom
                Case Else : flags = flags Or TextFormatFlags.VerticalCenter
            End Select
            Dim foreColor As Color = drawParams.AppearanceData.ForeColor
            If foreColor.IsEmpty Then foreColor = If(Me.Enabled, SystemColors.ControlText, SystemColors.GrayText)
            TextRenderer.DrawText(drawParams.Graphics, Me._text, drawParams.Font, Me.RectInsideBorders, foreColor, flags)
        End Sub

    End Class

End Namespace
