' Stand-in for the control vendor's grid class UltraGridGroupByRow (Infragistics.Win.UltraWinGrid), which is not in the code base.
' Written from the callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public Class UltraGridGroupByRow
        Inherits UltraGridRow

        Public Sub New(ByVal band As UltraGridBand, ByVal parentCollection As RowsCollection)
            MyBase.New(band, parentCollection)
        End Sub

        Public Overrides ReadOnly Property IsGroupByRow() As Boolean
            Get
                Return True
            End Get
        End Property

    End Class

End Namespace
