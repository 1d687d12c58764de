' Exposes this assembly's shared resource customizer; the class cannot be instantiated and has
' only this static accessor.
Imports Infragistics.Shared
Imports System.Runtime.InteropServices
Imports System.Resources



Namespace Infragistics.Win.UltraWinMaskedEdit

	<ComVisible(False)> _
	Public NotInheritable Class Resources

		Private Sub New()
		End Sub


		Public Shared ReadOnly Property Customizer() As ResourceCustomizer

			Get
				Return ResourceCustomizerLocator.Customizer
			End Get
		End Property

	End Class
End Namespace
