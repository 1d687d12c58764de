#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design

#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule

	''' <summary>
	''' Provides designer interaction logic for the UltraMonthViewSingle control.
	''' </summary>
	Public Class UltraMonthViewSingleDesigner
		Inherits UltraControlDesigner

	End Class

End Namespace
