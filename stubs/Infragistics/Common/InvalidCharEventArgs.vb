' Stand-in for the control vendor's InvalidCharEventArgs and handler (Infragistics.Win.UltraWinMaskedEdit), not
' in the code base. Written from the callers in Infragistics: a typed character the mask refuses.
Namespace Infragistics.Win.UltraWinMaskedEdit

    Public Class InvalidCharEventArgs
        Inherits EventArgs

        Private ReadOnly _char As Char
        Private ReadOnly _position As Integer
        Private _beep As Boolean = True

        Public Sub New(ByVal c As Char, ByVal position As Integer)
            Me._char = c
            Me._position = position
        End Sub

        Public ReadOnly Property [Char]() As Char
            Get
                Return Me._char
            End Get
        End Property

        Public ReadOnly Property Position() As Integer
            Get
                Return Me._position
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

    Public Delegate Sub InvalidCharEventHandler(ByVal sender As Object, ByVal e As InvalidCharEventArgs)

End Namespace
