' Stand-in for the editor-button members UltraGridComboEditor inherits from the vendor's EmbeddableEditorButtonBase
' (Infragistics.Win.UltraWinEditors), which comes in only with the Editors family (INFRAGISTICS_EDITORS). Without it,
' the combo editor keeps its own left and right button collections and the button events, so UltraCombo's
' ButtonsLeft/ButtonsRight and its editor-button events work; the buttons are not drawn (no button elements).
#If Not INFRAGISTICS_EDITORS Then
Imports Infragistics.Win.UltraWinEditors

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridComboEditor

        Private _buttonsLeft As EditorButtonsCollection
        Private _buttonsRight As EditorButtonsCollection

        Public Event AfterEditorButtonCloseUp As EditorButtonEventHandler
        Public Event BeforeEditorButtonDropDown As BeforeEditorButtonDropDownEventHandler
        Public Event EditorButtonClick As EditorButtonEventHandler
        Public Event EditorSpinButtonClick As SpinButtonClickEventHandler
        Public Event InitializeEditorButtonCheckState As InitializeCheckStateEventHandler
        Public Event BeforeEditorButtonCheckStateChanged As BeforeCheckStateChangedEventHandler
        Public Event AfterEditorButtonCheckStateChanged As EditorButtonEventHandler
        Public Event EditorButtonAdded As EditorButtonEventHandler

        Public ReadOnly Property ButtonsLeft() As EditorButtonsCollection
            Get
                If Me._buttonsLeft Is Nothing Then Me._buttonsLeft = Me.CreateButtons()
                Return Me._buttonsLeft
            End Get
        End Property

        Public ReadOnly Property ButtonsRight() As EditorButtonsCollection
            Get
                If Me._buttonsRight Is Nothing Then Me._buttonsRight = Me.CreateButtons()
                Return Me._buttonsRight
            End Get
        End Property

        Private Function CreateButtons() As EditorButtonsCollection
            Dim buttons As New EditorButtonsCollection()
            AddHandler buttons.ItemAdded, AddressOf Me.OnButtonAdded
            Return buttons
        End Function

        Private Sub OnButtonAdded(ByVal sender As Object, ByVal e As EditorButtonEventArgs)
            RaiseEvent EditorButtonAdded(Me, e)
        End Sub

        ''' <summary>Raises EditorButtonClick (for code that clicks a button of the combo).</summary>
        Friend Sub OnEditorButtonClick(ByVal e As EditorButtonEventArgs)
            RaiseEvent EditorButtonClick(Me, e)
        End Sub

    End Class

End Namespace
#End If

#If Not INFRAGISTICS_EDITORS Then
Namespace Infragistics.Win.UltraWinMaskedEdit

    ''' <summary>Stand-in for the masked editor's property ids (UltraWinMaskedEdit, Editors family): the one UltraCombo raises.</summary>
    Public Enum PropertyIds
        DisplayStyle
    End Enum

End Namespace
#End If
