' Stand-in for the control vendor's CalculatorButtonCollection (Infragistics.Win.UltraWinEditors.UltraWinCalc),
' not in the code base. The buttons of a calculator, in layout order, keyed by the key the calculator pushes.
' Written from the callers in Infragistics.
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinEditors.UltraWinCalc

    Public Class CalculatorButtonCollection
        Inherits KeyedSubObjectsCollectionBase

        Private ReadOnly _control As Control

        Public Sub New(ByVal control As Control)
            Me._control = control
        End Sub

        ''' <summary>The calculator (or drop-down) the buttons belong to.</summary>
        Public ReadOnly Property Control() As Control
            Get
                Return Me._control
            End Get
        End Property

        Protected Overrides ReadOnly Property InitialCapacity() As Integer
            Get
                Return 40
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As CalculatorButton
            Get
                Return DirectCast(Me.List(index), CalculatorButton)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As String) As CalculatorButton
            Get
                Return DirectCast(Me.GetItem(key), CalculatorButton)
            End Get
        End Property

        ''' <summary>Adds a button pushed as key, showing text.</summary>
        Public Function Add(ByVal key As String, ByVal text As String, ByVal visible As Boolean, ByVal type As CalculatorButtonType, ByVal keyCode As Keys, ByVal keyCodeAlternate As Keys) As CalculatorButton
            Dim button As New CalculatorButton(visible, text, Me.Count, type, keyCode, keyCodeAlternate)
            button.Key = key
            Me.AddButton(button)
            Return button
        End Function

        ''' <summary>Adds a button from its default row: its text is also its key.</summary>
        Friend Function Add(ByVal info As CalculatorButtonInitializationInfo, ByVal visible As Boolean) As CalculatorButton
            Return Me.Add(info.Text, info.Text, visible, info.Type, info.KeyCode, info.SecondaryKeyCode)
        End Function

        Public Function Add(ByVal button As CalculatorButton) As Integer
            Return Me.AddButton(button)
        End Function

        Private Function AddButton(ByVal button As CalculatorButton) As Integer
            Dim index As Integer = Me.InternalAdd(button)
            AddHandler button.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Return index
        End Function

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            Me.NotifyPropChange("Item", propChange)
        End Sub
    End Class

End Namespace
