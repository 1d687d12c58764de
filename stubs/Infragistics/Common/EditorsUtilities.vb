' Stand-in for the control vendor's Infragistics.Win.UltraWinEditors.Utilities, which is not in the code base.
' Written from the callers in Infragistics' DropDownButtonUIElement.vb and editors: how an editor element's buttons are
' drawn, as its owner says, and whether a control is on the active form.
Namespace Infragistics.Win.UltraWinEditors

    Partial Public NotInheritable Class Utilities
        Private Sub New()
        End Sub

        ''' <summary>The display style the element's owner gives its buttons.</summary>
        Public Shared Function GetButtonDisplayStyle(ByVal element As EmbeddableUIElementBase) As EmbeddableElementDisplayStyle
            Return element.Owner.GetDisplayStyle(element.OwnerContext)
        End Function

        Public Shared Function IsControlOnActiveForm(ByVal control As Control) As Boolean
            Return Infragistics.Win.Utilities.IsControlOnActiveForm(control)
        End Function

        ''' <summary>Whether the element's owner asks for the element to be drawn as active.</summary>
        Public Shared Function DrawAsActive(ByVal element As EmbeddableUIElementBase) As Boolean
            Return element.Owner.DrawAsActive(element.OwnerContext) = DefaultableBoolean.True
        End Function
    End Class

End Namespace
