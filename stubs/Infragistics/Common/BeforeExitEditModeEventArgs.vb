' Stand-in for the control vendor's BeforeExitEditModeEventArgs and handler (Infragistics.Win), which are not in
' the code base. Written from the callers in Infragistics: a cancellable exit from edit mode.
Namespace Infragistics.Win

    Public Class BeforeExitEditModeEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        Private ReadOnly _forceExit As Boolean
        Private ReadOnly _applyChanges As Boolean

        Public Sub New(ByVal forceExit As Boolean, ByVal applyChanges As Boolean)
            Me._forceExit = forceExit
            Me._applyChanges = applyChanges
        End Sub

        Public ReadOnly Property ForceExit() As Boolean
            Get
                Return Me._forceExit
            End Get
        End Property

        Public ReadOnly Property ApplyChanges() As Boolean
            Get
                Return Me._applyChanges
            End Get
        End Property
    End Class

    Public Delegate Sub BeforeExitEditModeEventHandler(ByVal sender As Object, ByVal e As BeforeExitEditModeEventArgs)

End Namespace
