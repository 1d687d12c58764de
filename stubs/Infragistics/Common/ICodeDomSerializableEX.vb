' Stand-in for the control vendor's ICodeDomSerializableEX (Infragistics.Shared.Serialization), which is not in the
' code base. Written from the callers in Infragistics: the calls a component gets once a whole form is (de)serialized.
Namespace Infragistics.Shared.Serialization

    Public Interface ICodeDomSerializableEX
        Inherits ICodeDomSerializable
        Sub AfterDeserializationCompleted(ByVal manager As System.ComponentModel.Design.Serialization.IDesignerSerializationManager)
        Sub AfterSerializationCompleted(ByVal manager As System.ComponentModel.Design.Serialization.IDesignerSerializationManager)
    End Interface

End Namespace
