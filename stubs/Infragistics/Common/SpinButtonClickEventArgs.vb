' Stand-in for the control vendor's SpinButtonClickEventArgs (Infragistics.Win.UltraWinEditors), which is not in the code base.
' Written from the callers in Infragistics: a click on a spin button of an editor, in an owner context.
Namespace Infragistics.Win.UltraWinEditors

    Public Class SpinButtonClickEventArgs
        Inherits EditorButtonEventArgs

        Private ReadOnly _owner As EmbeddableEditorOwnerBase
        Private ReadOnly _buttonType As SpinButtonItem
        Private _handled As Boolean

        Public Sub New(ByVal button As EditorButtonBase, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByVal buttonType As SpinButtonItem)
            MyBase.New(button, ownerContext)
            Me._owner = owner
            Me._buttonType = buttonType
        End Sub

        Public ReadOnly Property ButtonType() As SpinButtonItem
            Get
                Return Me._buttonType
            End Get
        End Property

        Public ReadOnly Property Owner() As EmbeddableEditorOwnerBase
            Get
                Return Me._owner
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
