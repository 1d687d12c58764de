' Exposes the shared resource customizer through a class that cannot be instantiated.
#Region " Namespace Imports "

Imports System.Resources
Imports System.Windows.Forms
Imports Infragistics.Shared


#End Region ' Namespace Imports

Namespace Infragistics.Win.UltraWinTabbedMdi
    Public NotInheritable Class Resources
        Private Sub New()

            Return
        End Sub

#Region " Infragistics Internal Customizers Main Entry Point "

        ''' <summary>
        ''' Returns what ResourceCustomizerLocator supplies, read on each access rather than stored
        ''' here.
        ''' </summary>
        Public Shared ReadOnly Property Customizer() As ResourceCustomizer
            Get
                Return ResourceCustomizerLocator.Customizer
            End Get
        End Property

#End Region ' Infragistics Internal Customizers Main Entry Point


    End Class
End Namespace
