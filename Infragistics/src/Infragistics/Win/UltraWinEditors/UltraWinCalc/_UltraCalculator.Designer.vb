Namespace Infragistics.Win.UltraWinEditors.UltraWinCalc

    Partial Class UltraCalculator
        Inherits UltraControlBase

        ''' <summary>
        ''' Forces cleanup of managed and unmanaged resources.
        ''' </summary>
        ''' <param name="disposing"></param>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not Me.components Is Nothing Then
                    Me.components.Dispose()
                End If

                If Not Me._defaultCalculatorEngine Is Nothing Then
                    RemoveHandler Me._defaultCalculatorEngine.BeforeCalculateImmediate, AddressOf CalculatorEngine_BeforeCalculateImmediate
                    RemoveHandler Me._defaultCalculatorEngine.BeforeCalculatePending, AddressOf CalculatorEngine_BeforeCalculatePending
                    RemoveHandler Me._defaultCalculatorEngine.DefaultCalculationFail, AddressOf CalculatorEngine_DefaultCalculationFail
                    RemoveHandler Me._defaultCalculatorEngine.AfterCalculateImmediate, AddressOf CalculatorEngine_AfterCalculateImmediate
                    RemoveHandler Me._defaultCalculatorEngine.BeforeActionButtonPressed, AddressOf CalculatorEngine_BeforeActionButtonPressed
                    RemoveHandler Me._defaultCalculatorEngine.AfterCalculatePending, AddressOf CalculatorEngine_AfterCalculatePending
                    RemoveHandler Me._defaultCalculatorEngine.AfterActionButtonPressed, AddressOf CalculatorEngine_AfterActionButtonPressed
                    RemoveHandler Me._defaultCalculatorEngine.AfterCalculationComplete, AddressOf CalculatorEngine_AfterCalculationComplete
                    RemoveHandler Me._defaultCalculatorEngine.BeforeButtonClicked, AddressOf CalculatorEngine_BeforeButtonClicked
                    RemoveHandler Me._defaultCalculatorEngine.AfterButtonClicked, AddressOf CalculatorEngine_AfterButtonClicked
                    Me._defaultCalculatorEngine = Nothing
                End If
            End If

            MyBase.Dispose(disposing)
        End Sub

        Private components As System.ComponentModel.Container = Nothing

        ''' <summary>
        ''' Initializes the structures and components needed for the control.
        ''' </summary>
        Private Sub InitializeComponent()
            ' 
            ' UltraCalculator
            ' 
        End Sub

    End Class
End Namespace
