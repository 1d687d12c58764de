' Stand-in part of Infragistics' UltraCalculator (Infragistics.Win.UltraWinEditors.UltraWinCalc): the serialization test of
' ShowCustomButtons that the drop-down calls and the class lacks (its Reset is present). Written from the callers.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinEditors.UltraWinCalc

    Partial Public Class UltraCalculator

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeShowCustomButtons() As Boolean
            Return Me._showCustomButtons
        End Function
    End Class

End Namespace
