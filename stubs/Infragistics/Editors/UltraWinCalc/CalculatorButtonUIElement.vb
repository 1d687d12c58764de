' Stand-in for the control vendor's CalculatorButtonUIElement (Infragistics.Win.UltraWinEditors.UltraWinCalc), not
' in the code base. The element of one calculator button: a raised button with the button's text; a click pushes
' the button on its calculator. Written from the callers in Infragistics.
Namespace Infragistics.Win.UltraWinEditors.UltraWinCalc

    Public Class CalculatorButtonUIElement
        Inherits ButtonUIElementBase

        Private _button As CalculatorButton

        Public Sub New(ByVal parent As UIElement, ByVal button As CalculatorButton)
            MyBase.New(parent)
            Me.Initialize(button)
        End Sub

        Public Sub Initialize(ByVal button As CalculatorButton)
            Me._button = button
            Me.PrimaryContext = button
        End Sub

        Public ReadOnly Property Button() As CalculatorButton
            Get
                Return Me._button
            End Get
        End Property

        Public ReadOnly Property UltraCalculator() As UltraCalculator
            Get
                Return TryCast(Me.Control, UltraCalculator)
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me._button IsNot Nothing AndAlso Me.UltraCalculator IsNot Nothing Then
                If Me.IsMouseOver Then Me._button.ResolveHotTrackingAppearance(Me, appearance, requestedProps)
                Me._button.ResolveAppearance(Me, appearance, requestedProps)
            End If
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            If Me._button Is Nothing Then Return
            Dim color As Color = drawParams.AppearanceData.ForeColor
            If color.IsEmpty Then color = SystemColors.ControlText
            If Not Me.Enabled Then color = SystemColors.GrayText
            TextRenderer.DrawText(drawParams.Graphics, Me._button.Text, If(Me.Control Is Nothing, System.Windows.Forms.Control.DefaultFont, Me.Control.Font), Me.RectInsideBorders, color, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
        End Sub

        Protected Overrides Sub OnClick()
            If Me._button IsNot Nothing AndAlso Me.UltraCalculator IsNot Nothing Then Me.UltraCalculator.OnCalcButtonClick(Me._button)
        End Sub
    End Class

End Namespace
