' Stand-in for the control vendor's ICodeDomSerializable (Infragistics.Shared.Serialization), which is not in the
' code base. Written from the callers in Infragistics: the calls a component gets around its designer code serialization.
Namespace Infragistics.Shared.Serialization

    Public Interface ICodeDomSerializable
        Sub AfterDeserialize(ByVal manager As System.ComponentModel.Design.Serialization.IDesignerSerializationManager)
        Sub BeforeSerialize(ByVal serializationInfo As CodeDomSerializationInfo)
        Sub AfterSerialize(ByVal serializationInfo As CodeDomSerializationInfo)
    End Interface

End Namespace
