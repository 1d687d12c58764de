' Stand-in part of the control vendor's UltraComponentManagerDesigner (Infragistics.Win.Design; the rest is the
' code base's own UltraComponentManagerDesigner.vb): the one place the designer's dialogs are shown from.
' Written from the callers in Infragistics.
Namespace Infragistics.Win.Design

    Partial Public Class UltraComponentManagerDesigner

        ''' <summary>Shows a designer dialog modally over owner.</summary>
        Protected Overridable Function ShowDialog(ByVal form As Form, ByVal owner As IWin32Window) As DialogResult
            Return form.ShowDialog(owner)
        End Function


        ''' <summary>Shows a designer dialog modally.</summary>
        Protected Function ShowDialog(ByVal form As Form) As DialogResult
            Return Me.ShowDialog(form, Nothing)
        End Function
    End Class

End Namespace
