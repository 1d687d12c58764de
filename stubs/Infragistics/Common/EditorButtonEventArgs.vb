' Stand-in for the control vendor's EditorButtonEventArgs (Infragistics.Win.UltraWinEditors), which is not in the code base.
' Written from the callers in Infragistics: the editor button an event is about, and the owner context it was clicked in.
Namespace Infragistics.Win.UltraWinEditors

    Public Class EditorButtonEventArgs
        Inherits EventArgs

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
