' Stand-in for the control vendor's ValidationErrorEventArgs (Infragistics.Win.UltraWinEditors), which is not in the code base.
' Written from the callers in Infragistics: the last valid value and the text that failed validation.
Namespace Infragistics.Win.UltraWinEditors

    Public Class ValidationErrorEventArgs
        Inherits EventArgs

        Private ReadOnly _lastValidValue As Object
        Private ReadOnly _invalidText As String
        Private _retainFocus As Boolean = True
        Private _beep As Boolean = True

        Public Sub New(ByVal lastValidValue As Object, ByVal invalidText As String)
            Me._lastValidValue = lastValidValue
            Me._invalidText = invalidText
        End Sub

        Public ReadOnly Property LastValidValue() As Object
            Get
                Return Me._lastValidValue
            End Get
        End Property

        Public ReadOnly Property InvalidText() As String
            Get
                Return Me._invalidText
            End Get
        End Property

        Public Property RetainFocus() As Boolean
            Get
                Return Me._retainFocus
            End Get
            Set(ByVal value As Boolean)
                Me._retainFocus = value
            End Set
        End Property

        Public Property Beep() As Boolean
            Get
                Return Me._beep
            End Get
            Set(ByVal value As Boolean)
                Me._beep = value
            End Set
        End Property
    End Class

End Namespace
