' Stand-in for the control vendor's special filter operands and FilterConditionRow (Infragistics.Win.UltraWinGrid),
' which are not in the code base: the operands (Blanks), (NonBlanks), (DBNull), (Empty) and a regular expression or
' wildcard pattern that the custom row filter dialog offers, and the row of that dialog's grid (an operator and an
' operand). Written from the callers in Infragistics' UltraWinGrid folder.

Namespace Infragistics.Win.UltraWinGrid

    Public Class BlanksClass
        Public Shared ReadOnly Value As New BlanksClass()

        Public Overrides Function ToString() As String
            Return SR.GetString("RowFilterDropDownBlanksItem")
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is BlanksClass
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return 1
        End Function
    End Class

    Public Class NonBlanksClass
        Public Shared ReadOnly Value As New NonBlanksClass()

        Public Overrides Function ToString() As String
            Return SR.GetString("RowFilterDropDownNonBlanksItem")
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is NonBlanksClass
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return 2
        End Function
    End Class

    Public Class DBNullClass
        Public Shared ReadOnly Value As New DBNullClass()

        Public Overrides Function ToString() As String
            Return SR.GetString("RowFilterDropDownDBNullItem")
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is DBNullClass
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return 3
        End Function
    End Class

    Public Class EmptyStringClass
        Public Shared ReadOnly Value As New EmptyStringClass()

        Public Overrides Function ToString() As String
            Return SR.GetString("RowFilterDropDownEmptyTextItem")
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return TypeOf obj Is EmptyStringClass
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return 4
        End Function
    End Class

    ''' <summary>An operand given as a pattern: a regular expression or a wildcard text.</summary>
    Public Class SpecialOperandClass
        Public Enum SpecialOperandType
            Regex
            Wildcard
        End Enum

        Private ReadOnly _operandType As SpecialOperandType
        Private ReadOnly _text As String

        Public Sub New(ByVal operandType As SpecialOperandType, ByVal text As String)
            Me._operandType = operandType
            Me._text = text
        End Sub

        Public ReadOnly Property OperandType() As SpecialOperandType
            Get
                Return Me._operandType
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Me._text
        End Function
    End Class

    ''' <summary>A row of the custom row filter dialog's grid: a comparison operator and its operand.</summary>
    Public Class FilterConditionRow
        Private _operator As FilterComparisionOperator = FilterComparisionOperator.Equals
        Private _operand As Object

        Public Property [Operator]() As FilterComparisionOperator
            Get
                Return Me._operator
            End Get
            Set(ByVal value As FilterComparisionOperator)
                Me._operator = value
            End Set
        End Property

        Public Property Operand() As Object
            Get
                Return Me._operand
            End Get
            Set(ByVal value As Object)
                Me._operand = value
            End Set
        End Property
    End Class

End Namespace
