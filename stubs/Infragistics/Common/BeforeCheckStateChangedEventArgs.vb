' Stand-in for the control vendor's BeforeCheckStateChangedEventArgs (Infragistics.Win.UltraWinEditors), which is not in the code base.
' Written from the callers in Infragistics: a state editor button about to change its check state, which a handler may cancel.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinEditors

    Public Class BeforeCheckStateChangedEventArgs
        Inherits CancelEventArgs

        Private ReadOnly _button As EditorButtonBase
        Private ReadOnly _context As Object

        Public Sub New(ByVal button As EditorButtonBase, ByVal context As Object)
            Me._button = button
            Me._context = context
        End Sub

        Public ReadOnly Property Button() As EditorButtonBase
            Get
                Return Me._button
            End Get
        End Property

        Public ReadOnly Property Context() As Object
            Get
                Return Me._context
            End Get
        End Property
    End Class

End Namespace
