' Stand-in for the control vendor's EditorButtonInfo (Infragistics.Win.UltraWinEditors), not in the code base.
' What an editor button needs to size itself for one owner context. Written from the callers in Infragistics.
Namespace Infragistics.Win.UltraWinEditors

    Public Class EditorButtonInfo
        Implements IDisposable

        Private ReadOnly _owner As EmbeddableEditorOwnerBase
        Private ReadOnly _ownerContext As Object

        Public Sub New(ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object)
            Me._owner = owner
            Me._ownerContext = ownerContext
        End Sub

        Public ReadOnly Property Owner() As EmbeddableEditorOwnerBase
            Get
                Return Me._owner
            End Get
        End Property

        Public ReadOnly Property OwnerContext() As Object
            Get
                Return Me._ownerContext
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
