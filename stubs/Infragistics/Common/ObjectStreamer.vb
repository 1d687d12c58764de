' Stand-in for the control vendor's ObjectStreamer (Infragistics.Shared.Serialization), not in the code base.
' Written from the callers in Infragistics (print documents, tabbed MDI manager): a serializable bag of named values.
' Saved, it writes each dictionary entry; loaded, its dictionary holds a SerializationEntry per saved name.
Imports System.Runtime.Serialization

Namespace Infragistics.Shared.Serialization

    <Serializable()> _
    Public Class ObjectStreamer
        Implements ISerializable

        Private ReadOnly _dictionary As New Hashtable()
        Private ReadOnly _assemblyName As String
        Private ReadOnly _version As Integer

        Public Sub New(ByVal assemblyName As String, ByVal version As Integer)
            Me._assemblyName = assemblyName
            Me._version = version
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            For Each entry As SerializationEntry In info
                Me._dictionary(entry.Name) = entry
            Next
        End Sub

        Public ReadOnly Property Dictionary() As IDictionary
            Get
                Return Me._dictionary
            End Get
        End Property

        Public ReadOnly Property AssemblyName() As String
            Get
                Return Me._assemblyName
            End Get
        End Property

        Public ReadOnly Property Version() As Integer
            Get
                Return Me._version
            End Get
        End Property

        Public Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            For Each entry As DictionaryEntry In Me._dictionary
                Dim value As Object = entry.Value
                If TypeOf value Is SerializationEntry Then value = DirectCast(value, SerializationEntry).Value
                info.AddValue(CStr(entry.Key), value)
            Next
        End Sub
    End Class

End Namespace
