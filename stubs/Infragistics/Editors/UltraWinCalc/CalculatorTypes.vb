' Stand-in for the control vendor's calculator enums and event delegates (Infragistics.Win.UltraWinEditors.
' UltraWinCalc: CalculatorButtonType, CalculatorStyle, CalculatorDropDownStyle and its obsolete spelling
' CaclulatorDropDownStyle, CalcDropDownHostButtonType, and the event handler delegates), which are not in the code
' base. Written from the callers in Infragistics.
Namespace Infragistics.Win.UltraWinEditors.UltraWinCalc

    Public Enum CalculatorButtonType
        Numeric
        [Operator]
        OperatorImmediateAction
        OperatorPerformPendingCalculations
        ActionButton
    End Enum

    Public Enum CalculatorStyle
        Basic
    End Enum

    Public Enum CalculatorDropDownStyle
        KeepCurrentValue
        ResetToZero
    End Enum

    Public Enum CaclulatorDropDownStyle
        KeepCurrentValue
        ResetToZero
    End Enum

    Public Enum CalcDropDownHostButtonType
        OK
        Cancel
    End Enum

    Public Delegate Sub BeforeButtonClickedEventHandler(ByVal sender As Object, ByVal e As OnBeforeButtonClickedEventArgs)
    Public Delegate Sub BeforeCalculatePendingEventHandler(ByVal sender As Object, ByVal e As OnCalculatePendingEventArgs)
    Public Delegate Sub BeforeCalculateImmediateEventHandler(ByVal sender As Object, ByVal e As OnCalculateImmediateEventArgs)
    Public Delegate Sub BeforeDefaultCalculationFailEventHandler(ByVal sender As Object, ByVal e As OnDefaultCalculationFailEventArgs)
    Public Delegate Sub CalculatorButtonEventHandler(ByVal sender As Object, ByVal e As CalculatorButtonEventArgs)

End Namespace
