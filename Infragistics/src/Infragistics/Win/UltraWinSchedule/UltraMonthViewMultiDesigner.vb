' Design-time support for UltraMonthViewMulti that limits how the control can be resized in the
' designer.
#Region "Imports"

Imports System.Drawing.Design
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design
Imports System.ComponentModel
Imports System.Windows.Forms

#End Region


Namespace Infragistics.Win.UltraWinSchedule
    ''' <summary>
    ''' A Designer for the UltraMonthViewMulti
    ''' </summary>
	Public Class UltraMonthViewMultiDesigner
        Inherits UltraControlDesigner

        Public Overrides ReadOnly Property SelectionRules() As System.Windows.Forms.Design.SelectionRules
            Get
                Dim monthViewMulti As UltraMonthViewMulti = TryCast(Me.Control, UltraMonthViewMulti)

                If monthViewMulti IsNot Nothing Then
                    If monthViewMulti.ResizeMode = ResizeMode.None Then
                        ' With ResizeMode None, the left and top sizing handles are removed; other
                        ' resize modes, and a designed control that is not an UltraMonthViewMulti,
                        ' get the base rules unchanged.
                        Return MyBase.SelectionRules And Not System.Windows.Forms.Design.SelectionRules.LeftSizeable And Not System.Windows.Forms.Design.SelectionRules.TopSizeable
                    End If
                End If

                Return MyBase.SelectionRules
            End Get
        End Property

    End Class

End Namespace
