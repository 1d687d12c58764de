' Stand-in for the control vendor's CalculatorEngine (Infragistics.Win.UltraWinEditors.UltraWinCalc), which is not
' in the code base: the arithmetic behind the calculator. Keys pushed are the calculator's button keys: digits and
' the decimal key build the entry; + - * / wait for the next operand (a pending operator is worked out first, left
' to right); = works out the pending one; sqrt, %, 1/x and +/- act on the entry at once; MC MR MS M+ use the
' memory; C clears all, CE the entry, Backspace the last digit. Division by zero and the like fail: the display shows
' the error until the next clear. Each step raises the Before/After events the calculator forwards; a handler that
' cancels a Before event supplies the result itself. Written from the callers in Infragistics.
Imports System.ComponentModel
Imports System.Globalization

Namespace Infragistics.Win.UltraWinEditors.UltraWinCalc

    Public Class CalculatorEngine

        Private _entry As String = "0"
        Private _accumulator As Decimal
        Private _pendingOperator As String
        Private _startNewEntry As Boolean = True
        Private _hasError As Boolean
        Private _errorText As String
        Private _memory As Decimal
        Private _hasMemory As Boolean
        Private _autoDetectDecimalSymbol As Boolean = True
        Private _decimalSymbol As String = "."
        Private _autoDetectGroupSymbol As Boolean = True
        Private _groupSymbol As String = ","
        Private _digitGrouping As Boolean
        Private _groupSize As Integer = 3

        Public Event BeforeButtonClicked As BeforeButtonClickedEventHandler
        Public Event AfterButtonClicked As CalculatorButtonEventHandler
        Public Event BeforeCalculateImmediate As BeforeCalculateImmediateEventHandler
        Public Event AfterCalculateImmediate As EventHandler
        Public Event BeforeCalculatePending As BeforeCalculatePendingEventHandler
        Public Event AfterCalculatePending As EventHandler
        Public Event BeforeActionButtonPressed As BeforeCalculateImmediateEventHandler
        Public Event AfterActionButtonPressed As EventHandler
        Public Event DefaultCalculationFail As BeforeDefaultCalculationFailEventHandler
        Public Event AfterCalculationComplete As EventHandler

#Region "Symbols"

        Public Property AutoDetectDecimalSymbol() As Boolean
            Get
                Return Me._autoDetectDecimalSymbol
            End Get
            Set(ByVal value As Boolean)
                Me._autoDetectDecimalSymbol = value
            End Set
        End Property

        Public Function ShouldSerializeAutoDetectDecimalSymbol() As Boolean
            Return Not Me._autoDetectDecimalSymbol
        End Function

        Public Sub ResetAutoDetectDecimalSymbol()
            Me._autoDetectDecimalSymbol = True
        End Sub

        ''' <summary>The decimal symbol shown: the culture's when auto-detected.</summary>
        Public Property DecimalSymbol() As String
            Get
                If Me._autoDetectDecimalSymbol Then Return CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                Return Me._decimalSymbol
            End Get
            Set(ByVal value As String)
                Me._decimalSymbol = If(String.IsNullOrEmpty(value), ".", value)
                Me._autoDetectDecimalSymbol = False
            End Set
        End Property

        Public Function ShouldSerializeDecimalSymbol() As Boolean
            Return Not Me._autoDetectDecimalSymbol AndAlso Me._decimalSymbol <> "."
        End Function

        Public Sub ResetDecimalSymbol()
            Me._decimalSymbol = "."
        End Sub

        Public Property AutoDetectGroupSymbol() As Boolean
            Get
                Return Me._autoDetectGroupSymbol
            End Get
            Set(ByVal value As Boolean)
                Me._autoDetectGroupSymbol = value
            End Set
        End Property

        Public Function ShouldSerializeAutoDetectGroupSymbol() As Boolean
            Return Not Me._autoDetectGroupSymbol
        End Function

        Public Sub ResetAutoDetectGroupSymbol()
            Me._autoDetectGroupSymbol = True
        End Sub

        Public Property GroupSymbol() As String
            Get
                If Me._autoDetectGroupSymbol Then Return CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator
                Return Me._groupSymbol
            End Get
            Set(ByVal value As String)
                Me._groupSymbol = If(value, String.Empty)
                Me._autoDetectGroupSymbol = False
            End Set
        End Property

        Public Function ShouldSerializeGroupSymbol() As Boolean
            Return Not Me._autoDetectGroupSymbol AndAlso Me._groupSymbol <> ","
        End Function

        Public Sub ResetGroupSymbol()
            Me._groupSymbol = ","
        End Sub

        Public Property DigitGrouping() As Boolean
            Get
                Return Me._digitGrouping
            End Get
            Set(ByVal value As Boolean)
                Me._digitGrouping = value
            End Set
        End Property

        Public Function ShouldSerializeDigitGrouping() As Boolean
            Return Me._digitGrouping
        End Function

        Public Sub ResetDigitGrouping()
            Me._digitGrouping = False
        End Sub

        Public Property GroupSize() As Integer
            Get
                Return Me._groupSize
            End Get
            Set(ByVal value As Integer)
                If value < 1 Then Throw New ArgumentOutOfRangeException("value")
                Me._groupSize = value
            End Set
        End Property

        Public Function ShouldSerializeGroupSize() As Boolean
            Return Me._groupSize <> 3
        End Function

        Public Sub ResetGroupSize()
            Me._groupSize = 3
        End Sub

#End Region

#Region "Display"

        Public ReadOnly Property HasErrorOccurred() As Boolean
            Get
                Return Me._hasError
            End Get
        End Property

        ''' <summary>The value of the entry shown.</summary>
        Public ReadOnly Property DisplayValue() As Decimal
            Get
                If Me._hasError Then Return 0D
                Return Me.EntryValue
            End Get
        End Property

        Private ReadOnly Property EntryValue() As Decimal
            Get
                Dim text As String = Me._entry
                If text.EndsWith(".") Then text = text.Substring(0, text.Length - 1)
                If text.Length = 0 OrElse text = "-" Then Return 0D
                Return Decimal.Parse(text, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture)
            End Get
        End Property

        ''' <summary>The entry as shown: the decimal and (when grouping) group symbols of the calculator.</summary>
        Public ReadOnly Property DisplayString() As String
            Get
                If Me._hasError Then Return Me._errorText
                Dim negative As Boolean = Me._entry.StartsWith("-")
                Dim text As String = If(negative, Me._entry.Substring(1), Me._entry)
                Dim point As Integer = text.IndexOf("."c)
                Dim intPart As String = If(point < 0, text, text.Substring(0, point))
                Dim fracPart As String = If(point < 0, Nothing, text.Substring(point + 1))
                If Me._digitGrouping AndAlso intPart.Length > Me._groupSize Then
                    Dim sb As New System.Text.StringBuilder()
                    For i As Integer = 0 To intPart.Length - 1
                        If i > 0 AndAlso (intPart.Length - i) Mod Me._groupSize = 0 Then sb.Append(Me.GroupSymbol)
                        sb.Append(intPart(i))
                    Next
                    intPart = sb.ToString()
                End If
                Dim result As String = If(negative, "-", String.Empty) & intPart
                If fracPart IsNot Nothing Then result &= Me.DecimalSymbol & fracPart
                Return result
            End Get
        End Property

        Private Shared Function Format(ByVal value As Decimal) As String
            Dim rounded As Decimal = Math.Round(value, 15)
            Dim text As String = rounded.ToString("0.###############", CultureInfo.InvariantCulture)
            Return text
        End Function

#End Region

#Region "Memory"

        Public ReadOnly Property HasMemoryValue() As Boolean
            Get
                Return Me._hasMemory
            End Get
        End Property

        ''' <summary>The number in memory; its Key is the number as shown.</summary>
        Public ReadOnly Property MemoryValue() As CalculatorValue
            Get
                Return New CalculatorValue(Me._memory)
            End Get
        End Property

        Public Sub MemoryStore(ByVal number As Decimal)
            Me._memory = number
            Me._hasMemory = Me._memory <> 0D
        End Sub

        Public Sub MemoryAdd(ByVal number As Decimal)
            Me._memory += number
            Me._hasMemory = Me._memory <> 0D
        End Sub

        Public Sub MemoryClear()
            Me._memory = 0D
            Me._hasMemory = False
        End Sub

        Public Sub MemoryStore()
            If Me._hasError Then Return
            Me._memory = Me.EntryValue
            Me._hasMemory = Me._memory <> 0D
            Me._startNewEntry = True
        End Sub

        Public Sub MemoryAdd()
            If Me._hasError Then Return
            Me._memory += Me.EntryValue
            Me._hasMemory = Me._memory <> 0D
            Me._startNewEntry = True
        End Sub

        Public Sub MemoryRecall()
            If Me._hasError Then Return
            Me._entry = Format(Me._memory)
            Me._startNewEntry = True
        End Sub

#End Region

#Region "Clearing"

        Public Sub ClearAll()
            Me._entry = "0"
            Me._accumulator = 0D
            Me._pendingOperator = Nothing
            Me._startNewEntry = True
            Me._hasError = False
            Me._errorText = Nothing
        End Sub

        Public Sub ClearEntry()
            If Me._hasError Then
                Me.ClearAll()
                Return
            End If
            Me._entry = "0"
            Me._startNewEntry = True
        End Sub

        Public Sub BackSpace()
            If Me._hasError OrElse Me._startNewEntry Then Return
            Me._entry = Me._entry.Substring(0, Me._entry.Length - 1)
            If Me._entry.Length = 0 OrElse Me._entry = "-" Then
                Me._entry = "0"
                Me._startNewEntry = True
            End If
        End Sub

        ''' <summary>Text the calculator could not parse: shown as an error. True when the display changes.</summary>
        Public Function HandleParseError(ByVal text As String, ByRef newDisplayText As String) As Boolean
            Me.Fail("Invalid input", New String() {text}, String.Empty)
            newDisplayText = Me.DisplayString
            Return True
        End Function

#End Region

#Region "Pushing buttons"

        Public Sub PushButton(ByVal button As CalculatorButton)
            If button Is Nothing Then Return
            Dim before As New OnBeforeButtonClickedEventArgs(button)
            RaiseEvent BeforeButtonClicked(Me, before)
            If before.Cancel Then Return
            Dim key As String = button.Key
            Select Case button.Type
                Case CalculatorButtonType.Numeric
                    Me.PushDigit(key)
                Case CalculatorButtonType.Operator
                    Me.PushOperator(key)
                Case CalculatorButtonType.OperatorImmediateAction
                    Me.Immediate(key)
                Case CalculatorButtonType.OperatorPerformPendingCalculations
                    Me.PerformPending()
                    Me._pendingOperator = Nothing
                    RaiseEvent AfterCalculationComplete(Me, EventArgs.Empty)
                Case CalculatorButtonType.ActionButton
                    Me.Action(key)
            End Select
            RaiseEvent AfterButtonClicked(Me, New CalculatorButtonEventArgs(button))
        End Sub

        Private Sub PushDigit(ByVal key As String)
            If Me._hasError Then Return
            If Me._startNewEntry Then
                Me._entry = "0"
                Me._startNewEntry = False
            End If
            If key = "." OrElse key = Me.DecimalSymbol Then
                If Me._entry.IndexOf("."c) < 0 Then Me._entry &= "."
                Return
            End If
            If key.Length <> 1 OrElse Not Char.IsDigit(key(0)) Then Return
            If Me._entry.Replace("-", String.Empty).Replace(".", String.Empty).Length >= 28 Then Return
            If Me._entry = "0" Then
                Me._entry = key
            ElseIf Me._entry = "-0" Then
                Me._entry = "-" & key
            Else
                Me._entry &= key
            End If
        End Sub

        Private Sub PushOperator(ByVal key As String)
            If Me._hasError Then Return
            If Me._pendingOperator IsNot Nothing AndAlso Not Me._startNewEntry Then
                If Not Me.PerformPending() Then Return
            ElseIf Me._pendingOperator Is Nothing Then
                Me._accumulator = Me.EntryValue
            End If
            Me._pendingOperator = key
            Me._startNewEntry = True
        End Sub

        ''' <summary>Works out accumulator (pending operator) entry; the result becomes the entry.</summary>
        Private Function PerformPending() As Boolean
            If Me._hasError Then Return False
            If Me._pendingOperator Is Nothing Then
                Me._startNewEntry = True
                Return True
            End If
            Dim current As String = Format(Me.EntryValue)
            Dim previous As String = Format(Me._accumulator)
            Dim e As New OnCalculatePendingEventArgs(current, previous, Me._pendingOperator)
            RaiseEvent BeforeCalculatePending(Me, e)
            Dim result As Decimal
            If e.Cancel Then
                result = e.CurrentValueDecimal
            Else
                Dim left As Decimal = Me._accumulator
                Dim right As Decimal = Me.EntryValue
                Try
                    Select Case Me._pendingOperator
                        Case "+"
                            result = left + right
                        Case "-"
                            result = left - right
                        Case "*"
                            result = left * right
                        Case "/"
                            If right = 0D Then
                                Me.Fail("Cannot divide by zero", New String() {previous, current}, Me._pendingOperator)
                                Return False
                            End If
                            result = left / right
                        Case Else
                            result = right
                    End Select
                Catch ex As OverflowException
                    Me.Fail("Overflow", New String() {previous, current}, Me._pendingOperator)
                    Return False
                End Try
            End If
            Me._accumulator = result
            Me._entry = Format(result)
            Me._startNewEntry = True
            RaiseEvent AfterCalculatePending(Me, EventArgs.Empty)
            Return True
        End Function

        Private Sub Immediate(ByVal key As String)
            If Me._hasError Then Return
            Dim current As String = Format(Me.EntryValue)
            Dim e As New OnCalculateImmediateEventArgs(current, key)
            RaiseEvent BeforeCalculateImmediate(Me, e)
            Dim value As Decimal = Me.EntryValue
            Dim result As Decimal
            If e.Cancel Then
                result = e.CurrentValueDecimal
            Else
                Select Case key
                    Case "+/-"
                        If Me._entry.StartsWith("-") Then
                            Me._entry = Me._entry.Substring(1)
                        ElseIf Me._entry <> "0" Then
                            Me._entry = "-" & Me._entry
                        End If
                        RaiseEvent AfterCalculateImmediate(Me, EventArgs.Empty)
                        Return
                    Case "sqrt"
                        If value < 0D Then
                            Me.Fail("Invalid input for function", New String() {current}, key)
                            Return
                        End If
                        result = CDec(Math.Sqrt(CDbl(value)))
                    Case "%"
                        result = Me._accumulator * value / 100D
                    Case "1/x"
                        If value = 0D Then
                            Me.Fail("Cannot divide by zero", New String() {current}, key)
                            Return
                        End If
                        result = 1D / value
                    Case Else
                        result = value
                End Select
            End If
            Me._entry = Format(result)
            Me._startNewEntry = True
            RaiseEvent AfterCalculateImmediate(Me, EventArgs.Empty)
        End Sub

        Private Sub Action(ByVal key As String)
            Dim e As New OnCalculateImmediateEventArgs(Format(Me.DisplayValue), key)
            RaiseEvent BeforeActionButtonPressed(Me, e)
            If e.Cancel Then Return
            Select Case key
                Case "MC"
                    Me.MemoryClear()
                Case "MR"
                    Me.MemoryRecall()
                Case "MS"
                    Me.MemoryStore()
                Case "M+"
                    Me.MemoryAdd()
                Case "C"
                    Me.ClearAll()
                Case "CE"
                    Me.ClearEntry()
                Case "Backspace"
                    Me.BackSpace()
            End Select
            RaiseEvent AfterActionButtonPressed(Me, EventArgs.Empty)
        End Sub

        ''' <summary>A failed calculation: unless a handler cancels, the display shows the error.</summary>
        Private Sub Fail(ByVal message As String, ByVal values As String(), ByVal operation As String)
            Dim e As New OnDefaultCalculationFailEventArgs(message, values, operation)
            RaiseEvent DefaultCalculationFail(Me, e)
            If e.Cancel Then
                Me.ClearAll()
                Return
            End If
            Me._hasError = True
            Me._errorText = e.ErrMsg
            Me._pendingOperator = Nothing
            Me._startNewEntry = True
        End Sub

#End Region

    End Class

    ''' <summary>A number of the calculator with its text (Key).</summary>
    Public Class CalculatorValue
        Private ReadOnly _value As Decimal

        Public Sub New(ByVal value As Decimal)
            Me._value = value
        End Sub

        Public ReadOnly Property Value() As Decimal
            Get
                Return Me._value
            End Get
        End Property

        Public ReadOnly Property Key() As String
            Get
                Return Math.Round(Me._value, 15).ToString("0.###############", CultureInfo.InvariantCulture)
            End Get
        End Property
    End Class

End Namespace
