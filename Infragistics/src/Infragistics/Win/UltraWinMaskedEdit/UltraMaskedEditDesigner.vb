#Region "Imports"

Imports System
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms

Imports System.Windows.Forms.Design

Imports Infragistics.Win
Imports Infragistics.Win.Design
Imports Infragistics.Win.UltraWinMaskedEdit
#End Region ' Imports

Namespace Infragistics.Win.UltraWinMaskedEdit
    Public Class UltraMaskedEditDesigner
		Inherits UltraControlDesigner


		Public Sub New ()
			MyBase.New()
		End Sub 'New


        Public Overrides ReadOnly Property SelectionRules() As SelectionRules
            Get
                ' A control that is not an UltraMaskedEdit skips the early return and gets the
                ' autosized rules.
                Dim maskedEdit As UltraMaskedEdit = TryCast(Me.Control, UltraMaskedEdit)

                ' if not autosized, return the base selection rules
                If maskedEdit IsNot Nothing AndAlso _
                    Not maskedEdit.AutoSize Then

                    Return MyBase.SelectionRules

                End If

                ' Autosized controls never get top or bottom sizing, so the height stays fixed.
                ' Moving and left and right sizing are always allowed. When the base rules include
                ' Visible, the control is visible; otherwise it is locked.
                Dim rules As System.Windows.Forms.Design.SelectionRules = System.Windows.Forms.Design.SelectionRules.Moveable Or System.Windows.Forms.Design.SelectionRules.LeftSizeable Or System.Windows.Forms.Design.SelectionRules.RightSizeable

                If (System.Windows.Forms.Design.SelectionRules.Visible And MyBase.SelectionRules) <> 0 Then
                    rules = rules Or System.Windows.Forms.Design.SelectionRules.Visible
                Else
                    rules = rules Or System.Windows.Forms.Design.SelectionRules.Locked
                End If

                Return rules
            End Get
        End Property 'SelectionRules


		
	End Class
End Namespace
