' Stand-in for the control vendor's CalcDropDownHostButtonUIElement (Infragistics.Win.UltraWinEditors.UltraWinCalc),
' not in the code base. The OK or Cancel button under a dropped-down calculator. Written from the callers in Infragistics.
Namespace Infragistics.Win.UltraWinEditors.UltraWinCalc

    Public Class CalcDropDownHostButtonUIElement
        Inherits ButtonUIElement

        Private ReadOnly _buttonType As CalcDropDownHostButtonType
        Private _text As String

        Public Sub New(ByVal parent As UIElement, ByVal buttonType As CalcDropDownHostButtonType)
            MyBase.New(parent)
            Me._buttonType = buttonType
            Me._text = If(buttonType = CalcDropDownHostButtonType.OK, "OK", "Cancel")
        End Sub

        Public Property Text() As String
            Get
                Return Me._text
            End Get
            Set(ByVal value As String)
                Me._text = value
                Me.Invalidate()
            End Set
        End Property

        Public ReadOnly Property ButtonKind() As CalcDropDownHostButtonType
            Get
                Return Me._buttonType
            End Get
        End Property

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            TextRenderer.DrawText(drawParams.Graphics, Me._text, If(Me.Control Is Nothing, System.Windows.Forms.Control.DefaultFont, Me.Control.Font), Me.RectInsideBorders, SystemColors.ControlText, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
        End Sub
    End Class

End Namespace
