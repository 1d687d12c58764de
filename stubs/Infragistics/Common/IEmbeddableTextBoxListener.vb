' Stand-in for the control vendor's Infragistics.Win.IEmbeddableTextBoxListener, which is not in the code base.
' Written from the editors that implement it (calendar combo, grid combo, combo editor): the edit text box
' reports its keyboard, mouse and text events to its listener.
Namespace Infragistics.Win

    Public Interface IEmbeddableTextBoxListener
        Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Sub OnLeave()
        Sub OnTextChanged()
        Sub OnClick()
        Sub OnDoubleClick()
        Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Sub OnMouseHover()
        Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
    End Interface

End Namespace
