' Stand-in for the control vendor's DefaultableInteger (Infragistics.Win), which is not in the code base: an
' integer setting that may be left at its default. Written from the callers in Infragistics (tab providers and settings).

Namespace Infragistics.Win

    <Serializable()> _
    Partial Public Structure DefaultableInteger
        Private _value As Integer
        Private _isSet As Boolean

        Public Sub New(ByVal value As Integer)
            Me._value = value
            Me._isSet = True
        End Sub

        ''' <summary>The value that means "use the default".</summary>
        Public Shared ReadOnly Property [Default]() As DefaultableInteger
            Get
                Return New DefaultableInteger()
            End Get
        End Property

        Public ReadOnly Property IsDefault() As Boolean
            Get
                Return Not Me._isSet
            End Get
        End Property

        Public ReadOnly Property Value() As Integer
            Get
                Return Me._value
            End Get
        End Property
    End Structure

End Namespace
