' Stand-in for the control vendor's formula engine interfaces (Infragistics.Win.CalcEngine), which are not in the
' code base. Written from the callers in Infragistics' UltraWinGrid folder; no calculation manager is in the code base, so
' a grid's formulas stay unevaluated unless one is set.

Namespace Infragistics.Win.CalcEngine

    Public Interface IUltraCalcManager
        Function PerformAction(ByVal action As UltraCalcAction, ByVal data As Object) As Object
    End Interface

    Public Interface IUltraCalcParticipant
    End Interface

    Public Interface IUltraCalcReference
    End Interface

    Public Interface IUltraCalcReferenceCollection
        Inherits IEnumerable
    End Interface

    Public Interface IFormulaValueConverter
    End Interface

    Public Interface IFormulaProvider
        ReadOnly Property CalcManager() As IUltraCalcManager
        ReadOnly Property Participant() As IUltraCalcParticipant
        ReadOnly Property Reference() As IUltraCalcReference
    End Interface

End Namespace

Namespace Infragistics.Win.UltraWinGrid.Design

    ' Stand-in for the control vendor's converter that lists the editor controls on a form for a column's
    ' EditorControl property.
    Public Class ColumnEditorControlReferenceConverter
        Inherits System.ComponentModel.ReferenceConverter
        Public Sub New(ByVal type As Type)
            MyBase.New(type)
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.CalcEngine

    Public Enum UltraCalcAction
        AddReferenceToRecalcChain
        RemoveReferenceFromRecalcChain
        Recalc
    End Enum

    Public Class UltraCalcException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace
