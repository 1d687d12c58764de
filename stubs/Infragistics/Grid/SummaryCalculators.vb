' Stand-in for the control vendor's built-in summary calculators AverageSummaryCalculator, CountSummaryCalculator,
' MaximumSummaryCalculator, MinimumSummaryCalculator, SumSummaryCalculator (Infragistics.Win.UltraWinGrid), which are
' not in the code base. Written from SummaryValue.vb, which creates one per summary type.
' Each aggregates the source column's values of the data rows; DBNull and Nothing are skipped.

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>Shared part of the built-in calculators: reads a row's source column value.</summary>
    Friend MustInherit Class BuiltInSummaryCalculatorBase
        Implements ICustomSummaryCalculator

        Protected Shared Function GetValue(ByVal summarySettings As SummarySettings, ByVal row As UltraGridRow) As Object
            If summarySettings Is Nothing OrElse summarySettings.SourceColumn Is Nothing OrElse row Is Nothing Then Return Nothing
            Dim value As Object = row.GetCellValue(summarySettings.SourceColumn)
            If TypeOf value Is DBNull Then Return Nothing
            Return value
        End Function

        Protected Shared Function ToDecimal(ByVal value As Object, ByRef result As Decimal) As Boolean
            Try
                result = Convert.ToDecimal(value, Globalization.CultureInfo.CurrentCulture)
                Return True
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Return False
            End Try
        End Function

        Public MustOverride Sub BeginCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) Implements ICustomSummaryCalculator.BeginCustomSummary
        Public MustOverride Sub AggregateCustomSummary(ByVal summarySettings As SummarySettings, ByVal row As UltraGridRow) Implements ICustomSummaryCalculator.AggregateCustomSummary
        Public MustOverride Function EndCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) As Object Implements ICustomSummaryCalculator.EndCustomSummary
    End Class

    Friend Class SumSummaryCalculator
        Inherits BuiltInSummaryCalculatorBase

        Protected total As Decimal
        Protected count As Integer

        Public Overrides Sub BeginCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection)
            Me.total = 0D
            Me.count = 0
        End Sub

        Public Overrides Sub AggregateCustomSummary(ByVal summarySettings As SummarySettings, ByVal row As UltraGridRow)
            Dim value As Object = GetValue(summarySettings, row)
            Dim d As Decimal
            If value IsNot Nothing AndAlso ToDecimal(value, d) Then
                Me.total += d
                Me.count += 1
            End If
        End Sub

        Public Overrides Function EndCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) As Object
            Return Me.total
        End Function
    End Class

    Friend Class AverageSummaryCalculator
        Inherits SumSummaryCalculator

        Public Overrides Function EndCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) As Object
            If Me.count = 0 Then Return DBNull.Value
            Return Me.total / Me.count
        End Function
    End Class

    Friend Class CountSummaryCalculator
        Inherits BuiltInSummaryCalculatorBase

        Private count As Integer

        Public Overrides Sub BeginCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection)
            Me.count = 0
        End Sub

        Public Overrides Sub AggregateCustomSummary(ByVal summarySettings As SummarySettings, ByVal row As UltraGridRow)
            Me.count += 1
        End Sub

        Public Overrides Function EndCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) As Object
            Return Me.count
        End Function
    End Class

    ''' <summary>Keeps the largest (or smallest) value, compared as IComparable.</summary>
    Friend Class MaximumSummaryCalculator
        Inherits BuiltInSummaryCalculatorBase

        Private best As Object

        Protected Overridable ReadOnly Property Sign() As Integer
            Get
                Return 1
            End Get
        End Property

        Public Overrides Sub BeginCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection)
            Me.best = Nothing
        End Sub

        Public Overrides Sub AggregateCustomSummary(ByVal summarySettings As SummarySettings, ByVal row As UltraGridRow)
            Dim value As Object = GetValue(summarySettings, row)
            Dim comparable As IComparable = TryCast(value, IComparable)
            If comparable Is Nothing Then Return
            If Me.best Is Nothing Then
                Me.best = value
                Return
            End If
            Try
                If comparable.CompareTo(Me.best) * Me.Sign > 0 Then Me.best = value
            Catch ex As ArgumentException
                ' values of different types are not compared
            End Try
        End Sub

        Public Overrides Function EndCustomSummary(ByVal summarySettings As SummarySettings, ByVal rows As RowsCollection) As Object
            If Me.best Is Nothing Then Return DBNull.Value
            Return Me.best
        End Function
    End Class

    Friend Class MinimumSummaryCalculator
        Inherits MaximumSummaryCalculator

        Protected Overrides ReadOnly Property Sign() As Integer
            Get
                Return -1
            End Get
        End Property
    End Class

End Namespace
