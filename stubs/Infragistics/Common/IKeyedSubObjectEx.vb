' Stand-in for the control vendor's IKeyedSubObjectEx (Infragistics.Shared), which is not in the code base: a keyed
' object's key in lower case and interned, so keys compare by reference. Written from the callers in Infragistics.
Namespace Infragistics.Shared

    Public Interface IKeyedSubObjectEx
        Inherits IKeyedSubObject
        ReadOnly Property KeyLowercaseInterned() As String
    End Interface

End Namespace
