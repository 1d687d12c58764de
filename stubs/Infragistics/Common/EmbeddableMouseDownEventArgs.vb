' Stand-in for the control vendor's EmbeddableMouseDownEventArgs (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: a mouse down on an embeddable element, which the owner may eat.
Namespace Infragistics.Win

    Public Class EmbeddableMouseDownEventArgs
        Inherits EmbeddableMouseEventArgs

        Private _eatMessage As Boolean
        Private ReadOnly _element As EmbeddableUIElementBase

        Public Sub New(ByVal element As EmbeddableUIElementBase, ByVal isButton As Boolean, ByVal mouseArgs As MouseEventArgs)
            MyBase.New(mouseArgs, isButton)
            Me._element = element
        End Sub

        Public ReadOnly Property Element() As EmbeddableUIElementBase
            Get
                Return Me._element
            End Get
        End Property

        Private _notifyParentElement As Boolean = True

        ''' <summary>Whether the embeddable element passes the mouse down on to its parent element (True unless the owner says not).</summary>
        Public Property NotifyParentElement() As Boolean
            Get
                Return Me._notifyParentElement
            End Get
            Set(ByVal value As Boolean)
                Me._notifyParentElement = value
            End Set
        End Property

        Public Property EatMessage() As Boolean
            Get
                Return Me._eatMessage
            End Get
            Set(ByVal value As Boolean)
                Me._eatMessage = value
            End Set
        End Property
    End Class

End Namespace
