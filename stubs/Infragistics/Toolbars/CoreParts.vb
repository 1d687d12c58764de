' Stand-in parts of the control vendor's core classes (Infragistics.Shared.Serialization.Utils, the rest in
' stubs/Infragistics/ValueListSupport.vb) that the toolbars call: a value as invariant text and a deserialized
' property that says whether it was there (ConvertToString(value, invariant) is in UtilsConvertToString.vb).
' Written from the callers in UltraWinToolbars.
Imports System.Runtime.Serialization

Namespace Infragistics.Shared.Serialization

    Partial Public NotInheritable Class Utils

        ''' <summary>The entry's value as type; valuePresent tells whether the entry held one.</summary>
        Public Shared Function DeserializeProperty(ByVal entry As SerializationEntry, ByVal type As Type, ByVal defaultValue As Object, ByRef valuePresent As Boolean) As Object
            valuePresent = entry.Value IsNot Nothing
            Return DeserializeProperty(entry, type, defaultValue)
        End Function
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>The type whose namespace anchors the toolbars' embedded resources (cursors, images).</summary>
    Friend NotInheritable Class AssemblyRef
        Private Sub New()
        End Sub

        Public Shared ReadOnly ResourcesType As Type = GetType(AssemblyRef)
    End Class

End Namespace
