' Stand-in for the control vendor's InvalidOperationEventArgs and handler (Infragistics.Win.UltraWinMaskedEdit),
' not in the code base. Written from the callers in Infragistics: an action the masked editor cannot perform.
Namespace Infragistics.Win.UltraWinMaskedEdit

    Public Class InvalidOperationEventArgs
        Inherits EventArgs

        Private ReadOnly _action As MaskedEditAction
        Private _beep As Boolean = True

        Public Sub New(ByVal action As MaskedEditAction)
            Me._action = action
        End Sub

        Public ReadOnly Property Action() As MaskedEditAction
            Get
                Return Me._action
            End Get
        End Property

        Public Property Beep() As Boolean
            Get
                Return Me._beep
            End Get
            Set(ByVal value As Boolean)
                Me._beep = value
            End Set
        End Property
    End Class

    Public Delegate Sub InvalidOperationEventHandler(ByVal sender As Object, ByVal e As InvalidOperationEventArgs)

End Namespace
