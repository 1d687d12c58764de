Imports System.Windows.Forms.Design
Imports System.Windows.Forms.Design.Behavior

Namespace Infragistics.Win.UltraWinEditors.UltraWinCalc
''' <summary>
''' Declares only an empty constructor, so all design-time behavior comes from UltraControlDesigner.
''' </summary>
Public Class UltraCalculatorDesigner
	Inherits UltraControlDesigner

		''' <summary>
		''' Creates a new instance of the UltraCalculatorDesigner class.
		''' </summary>
		Public Sub New()
		End Sub
    End Class
End Namespace
