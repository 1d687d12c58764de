' Stand-in for the control vendor's UltraCodeDomSerializer (Infragistics.Shared.Serialization), which is not in the
' code base. Written from the callers in Infragistics: the designer serializer their DesignerSerializer attributes name; it
' serializes as the framework's serializer does and calls the component's ICodeDomSerializable hooks around it.
Imports System.ComponentModel.Design.Serialization

Namespace Infragistics.Shared.Serialization

    Public Class UltraCodeDomSerializer
        Inherits CodeDomSerializer

        Public Overrides Function Serialize(ByVal manager As IDesignerSerializationManager, ByVal value As Object) As Object
            Dim info As New CodeDomSerializationInfo(manager)
            Dim serializable As ICodeDomSerializable = TryCast(value, ICodeDomSerializable)
            If serializable IsNot Nothing Then serializable.BeforeSerialize(info)
            Dim result As Object = MyBase.Serialize(manager, value)
            If serializable IsNot Nothing Then serializable.AfterSerialize(info)
            Return result
        End Function

        Public Overrides Function Deserialize(ByVal manager As IDesignerSerializationManager, ByVal codeObject As Object) As Object
            Dim result As Object = MyBase.Deserialize(manager, codeObject)
            Dim serializable As ICodeDomSerializable = TryCast(result, ICodeDomSerializable)
            If serializable IsNot Nothing Then serializable.AfterDeserialize(manager)
            Return result
        End Function
    End Class

End Namespace
