' Stand-in for the control vendor's EmbeddableClickEventArgs (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: a click on an embeddable element.
Namespace Infragistics.Win

    Public Class EmbeddableClickEventArgs
        Inherits EventArgs

        Private ReadOnly _isButton As Boolean

        Public Sub New(ByVal isButton As Boolean)
            Me._isButton = isButton
        End Sub

        Public ReadOnly Property IsButton() As Boolean
            Get
                Return Me._isButton
            End Get
        End Property
    End Class

End Namespace
