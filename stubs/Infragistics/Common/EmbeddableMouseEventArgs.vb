' Stand-in for the control vendor's EmbeddableMouseEventArgs (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: a mouse event an embeddable element passes to its owner.
Namespace Infragistics.Win

    Public Class EmbeddableMouseEventArgs
        Inherits EventArgs

        Private ReadOnly _mouseArgs As MouseEventArgs
        Private ReadOnly _isButton As Boolean
        Private _handled As Boolean

        Public Sub New(ByVal mouseArgs As MouseEventArgs, ByVal isButton As Boolean)
            Me._mouseArgs = mouseArgs
            Me._isButton = isButton
        End Sub

        Public ReadOnly Property MouseArgs() As MouseEventArgs
            Get
                Return Me._mouseArgs
            End Get
        End Property

        Public ReadOnly Property IsButton() As Boolean
            Get
                Return Me._isButton
            End Get
        End Property

        Public Property Handled() As Boolean
            Get
                Return Me._handled
            End Get
            Set(ByVal value As Boolean)
                Me._handled = value
            End Set
        End Property
    End Class

End Namespace
