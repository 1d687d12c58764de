' Stand-in for the control vendor's ValidateCheckStateEventArgs (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: a check state change that a handler may refuse or redirect.
Imports System.ComponentModel

Namespace Infragistics.Win

    Public Class ValidateCheckStateEventArgs
        Inherits CancelEventArgs

        Private ReadOnly _oldCheckState As CheckState
        Private _newCheckState As CheckState

        Public Sub New(ByVal oldCheckState As CheckState, ByVal newCheckState As CheckState)
            Me._oldCheckState = oldCheckState
            Me._newCheckState = newCheckState
        End Sub

        Public ReadOnly Property OldCheckState() As CheckState
            Get
                Return Me._oldCheckState
            End Get
        End Property

        Public Property NewCheckState() As CheckState
            Get
                Return Me._newCheckState
            End Get
            Set(ByVal value As CheckState)
                Me._newCheckState = value
            End Set
        End Property
    End Class

End Namespace
