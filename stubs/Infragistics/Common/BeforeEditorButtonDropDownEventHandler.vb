' Stand-in for the control vendor's BeforeEditorButtonDropDownEventHandler (Infragistics.Win.UltraWinEditors), which is not in the code base.
' Written from the callers in Infragistics: the handler of BeforeEditorButtonDropDown.
Namespace Infragistics.Win.UltraWinEditors

    Public Delegate Sub BeforeEditorButtonDropDownEventHandler(ByVal sender As Object, ByVal e As BeforeEditorButtonDropDownEventArgs)

End Namespace
