' Designer that first applies the base design-time defaults and then sets the text of a newly
' placed UltraProgressBar to the "[Formatted]" placeholder.
Imports System.Design
Imports Infragistics.Win
Imports Infragistics.Win.Design

Namespace Infragistics.Win.UltraWinProgressBar
#Region "UltraProgressBarDesigner"
    Public Class UltraProgressBarDesigner
        Inherits Infragistics.Win.Design.UltraControlDesigner

        Public Overrides Sub OnSetComponentDefaults()
            MyBase.OnSetComponentDefaults()

            ' The type check means any other control handled by this designer gets only the base
            ' defaults.
            If Me.Control IsNot Nothing AndAlso TypeOf Me.Control Is UltraProgressBar Then
                Me.Control.Text = "[Formatted]"
            End If
        End Sub

    End Class

#End Region ' UltraProgressBarDesigner
End Namespace
