' Stand-in for the control vendor's EditorDataFilterConvertArgs (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: the value a data filter converts, and which way.
Namespace Infragistics.Win

    Public Class EditorDataFilterConvertArgs
        Inherits EventArgs

        Private ReadOnly _editor As EmbeddableEditorBase
        Private ReadOnly _direction As ConversionDirection
        Private ReadOnly _value As Object
        Private ReadOnly _ownerContext As Object
        Private _handled As Boolean
        Private _isValid As Boolean = True

        Public Sub New(ByVal editor As EmbeddableEditorBase, ByVal direction As ConversionDirection, ByVal value As Object, ByVal ownerContext As Object)
            Me._editor = editor
            Me._direction = direction
            Me._value = value
            Me._ownerContext = ownerContext
        End Sub

        Public ReadOnly Property Editor() As EmbeddableEditorBase
            Get
                Return Me._editor
            End Get
        End Property

        Public ReadOnly Property Direction() As ConversionDirection
            Get
                Return Me._direction
            End Get
        End Property

        Public ReadOnly Property Value() As Object
            Get
                Return Me._value
            End Get
        End Property

        Public ReadOnly Property OwnerContext() As Object
            Get
                Return Me._ownerContext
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

        Public Property IsValid() As Boolean
            Get
                Return Me._isValid
            End Get
            Set(ByVal value As Boolean)
                Me._isValid = value
            End Set
        End Property
    End Class

End Namespace
