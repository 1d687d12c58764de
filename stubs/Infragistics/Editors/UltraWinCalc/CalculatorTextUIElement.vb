' Stand-in for the control vendor's CalculatorTextUIElement (Infragistics.Win.UltraWinEditors.UltraWinCalc), not
' in the code base. The calculator's display: its text right-aligned in an inset box. Written from the callers in
' Infragistics.
Namespace Infragistics.Win.UltraWinEditors.UltraWinCalc

    Public Class CalculatorTextUIElement
        Inherits TextUIElement

        Public Sub New(ByVal parent As UIElement, ByVal text As String)
            MyBase.New(parent, text)
        End Sub

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Inset
            End Get
        End Property

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            Dim color As Color = drawParams.AppearanceData.ForeColor
            If color.IsEmpty Then color = SystemColors.WindowText
            TextRenderer.DrawText(drawParams.Graphics, Me.Text, If(Me.Control Is Nothing, System.Windows.Forms.Control.DefaultFont, Me.Control.Font), Me.RectInsideBorders, color, TextFormatFlags.Right Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
        End Sub
    End Class

End Namespace
