' Exposes, through one shared property, the resource customizer from ResourceCustomizerLocator;
' the private constructor prevents instances.
Imports System.Resources
Imports System.ComponentModel

Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule

#Region "Resources Class"

	Public Class Resources
		Private Sub New()
		End Sub 

        Public Shared ReadOnly Property Customizer() As Infragistics.Shared.ResourceCustomizer
            Get
                Return ResourceCustomizerLocator.Customizer
            End Get
        End Property

	End Class

#End Region ' Resources Class

End Namespace
