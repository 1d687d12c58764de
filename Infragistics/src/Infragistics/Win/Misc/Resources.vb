#Region "Imports"

Imports System.Runtime.InteropServices

#End Region

Namespace Infragistics.Win.Misc

#Region "Resources"

	''' <summary>
	''' Provides methods to retrieve culture-specific resources.
	''' </summary>
	<ComVisible(False)>
	Public NotInheritable Class Resources

#Region "Constructor"

		''' <summary>
		''' The private constructor keeps the class from being instantiated; only its shared members
		''' are used.
		''' </summary>
		Private Sub New() ' Prevent any outside objects from being created. This class is just a wrapper so all of the methods can be static.
		End Sub

#End Region ' Constructor

#Region "Properties"

		''' <summary>
		''' Return the Global ResourceCustomizer
		''' </summary>
		''' <value>Global ResourceCustomizer</value>
		Public Shared ReadOnly Property Customizer() As Infragistics.Shared.ResourceCustomizer
			Get
				' This is the same customizer that SR consults before falling back to resources.
				Return ResourceCustomizerLocator.Customizer
			End Get
		End Property

#End Region ' Properties

	End Class

#End Region ' Resources

End Namespace
