' Stand-in part of the control vendor's core class Infragistics.Shared.Serialization.Utils (the rest in
' stubs/Infragistics/ValueListSupport.vb): a value as invariant or current-culture text, as the toolbars call it.
' The Editors family's stand-ins hold the same member, so App.vbproj leaves this file out when Editors is built too.

Namespace Infragistics.Shared.Serialization

    Partial Public NotInheritable Class Utils

        ''' <summary>A value as text in the invariant or the current culture (Nothing as empty text).</summary>
        Public Shared Function ConvertToString(ByVal value As Object, ByVal invariant As Boolean) As String
            Return ConvertToString(value, Nothing, If(invariant, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.CultureInfo.CurrentCulture))
        End Function
    End Class

End Namespace
