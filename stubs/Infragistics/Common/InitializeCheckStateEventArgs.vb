' Stand-in for the control vendor's InitializeCheckStateEventArgs (Infragistics.Win.UltraWinEditors), which is not in the code base.
' Written from the callers in Infragistics: a state editor button whose check state is set up for an owner context.
Namespace Infragistics.Win.UltraWinEditors

    Public Class InitializeCheckStateEventArgs
        Inherits EditorButtonEventArgs

        Private _checkState As CheckState

        Public Sub New(ByVal button As EditorButtonBase, ByVal context As Object, ByVal checkState As CheckState)
            MyBase.New(button, context)
            Me._checkState = checkState
        End Sub

        Public Property CheckState() As CheckState
            Get
                Return Me._checkState
            End Get
            Set(ByVal value As CheckState)
                Me._checkState = value
            End Set
        End Property
    End Class

End Namespace
