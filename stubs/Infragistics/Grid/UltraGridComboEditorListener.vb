' Members of UltraGridComboEditor (Infragistics' UltraWinGrid/UltraGridComboEditor.vb) that the IEmbeddableTextBoxListener it
' implements asks for and that no file of the code base holds. The combo listens only to its text box's mouse
' events (UltraCombo.TextBoxEvent); its keys and text reach it through the editor itself, so these do nothing.
Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridComboEditor

        Private Sub IEmbeddableTextBoxListener_OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs) Implements IEmbeddableTextBoxListener.OnKeyDown
        End Sub

        Private Sub IEmbeddableTextBoxListener_OnLeave() Implements IEmbeddableTextBoxListener.OnLeave
        End Sub

        Private Sub IEmbeddableTextBoxListener_OnTextChanged() Implements IEmbeddableTextBoxListener.OnTextChanged
        End Sub
    End Class

End Namespace
