' Stand-in for the control vendor's CalcDropDownHost (Infragistics.Win.UltraWinEditors.UltraWinCalc), not in the
' code base. The control an UltraCalculatorDropDown drops down: an UltraCalculator, with OK and Cancel buttons
' under it when asked; OK puts the calculator's value into the drop-down, Cancel closes it unchanged. Written
' from the callers in Infragistics.
Namespace Infragistics.Win.UltraWinEditors.UltraWinCalc

    Public Class CalcDropDownHost
        Inherits UltraControlBase

        Private ReadOnly _dropDown As UltraCalculatorDropDown
        Private ReadOnly _calculator As UltraCalculator
        Private _element As CalcDropDownHostUIElement
        Private _showOKCancel As Boolean = True
        Private _supportThemes As Boolean = True

        Public Sub New(ByVal dropDown As UltraCalculatorDropDown)
            Me._dropDown = dropDown
            Me._calculator = New UltraCalculator()
            Me._calculator.Location = New Point(Me.DefaultButtonHPad, Me.DefaultButtonHPad)
            Me.Controls.Add(Me._calculator)
        End Sub

        Public ReadOnly Property UltraCalculator() As UltraCalculator
            Get
                Return Me._calculator
            End Get
        End Property

        Public ReadOnly Property UltraCalculatorDropDown() As UltraCalculatorDropDown
            Get
                Return Me._dropDown
            End Get
        End Property

        Public Property ShowOKCancel() As Boolean
            Get
                Return Me._showOKCancel
            End Get
            Set(ByVal value As Boolean)
                Me._showOKCancel = value
                Me.ControlUIElement.DirtyChildElements(True)
            End Set
        End Property

        Public Shadows Property SupportThemes() As Boolean
            Get
                Return Me._supportThemes
            End Get
            Set(ByVal value As Boolean)
                Me._supportThemes = value
            End Set
        End Property

        Friend ReadOnly Property DefaultButtonSize() As Size
            Get
                Return New Size(60, 22)
            End Get
        End Property

        Friend ReadOnly Property DefaultButtonHPad() As Integer
            Get
                Return 4
            End Get
        End Property

        Friend ReadOnly Property DefaultButtonVPad() As Integer
            Get
                Return 4
            End Get
        End Property

        Friend ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Solid
            End Get
        End Property

        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                If Me._element Is Nothing Then Me._element = New CalcDropDownHostUIElement(Me)
                Return Me._element
            End Get
        End Property

        Friend Sub OKButtonPressed(ByVal sender As Object, ByVal e As UIElementEventArgs)
            Me._dropDown.Value = Me._calculator.DisplayValue
            Me._dropDown.CloseUp()
        End Sub

        Friend Sub CancelButtonPressed(ByVal sender As Object, ByVal e As UIElementEventArgs)
            Me._dropDown.CloseUp()
        End Sub
    End Class

End Namespace
