' Keeps an auto-sized UltraComboEditor from being resized in height on the design surface, and
' gives any other control the base designer's rules.
Namespace Infragistics.Win.UltraWinEditors

    ''' <summary>
    ''' UltraComboEditorDesigner class.
    ''' </summary>   
    Public Class UltraComboEditorDesigner
        Inherits TextEditorControlBaseDesigner

        Public Overrides ReadOnly Property SelectionRules() As System.Windows.Forms.Design.SelectionRules
            Get
                Dim ultraComboEditor As UltraComboEditor = TryCast(Me.Control, UltraComboEditor)
                If Not ultraComboEditor Is Nothing AndAlso ultraComboEditor.AutoSize Then
                    ' Clears both vertical sizing flags from whatever the base allows, so the
                    ' designer cannot drag the height, while every other rule stays as the base
                    ' returned it.
                    Return MyBase.SelectionRules And Not System.Windows.Forms.Design.SelectionRules.TopSizeable And Not System.Windows.Forms.Design.SelectionRules.BottomSizeable
                Else
                    Return MyBase.SelectionRules
                End If
            End Get
        End Property
    End Class

End Namespace
