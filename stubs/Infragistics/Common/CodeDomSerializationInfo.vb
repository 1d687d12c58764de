' Stand-in for the control vendor's CodeDomSerializationInfo (Infragistics.Shared.Serialization), which is not in the
' code base. Written from the callers in Infragistics: what a serializing component is handed (the designer's manager).
Namespace Infragistics.Shared.Serialization

    Public Class CodeDomSerializationInfo

        Private ReadOnly _manager As System.ComponentModel.Design.Serialization.IDesignerSerializationManager

        Public Sub New(ByVal manager As System.ComponentModel.Design.Serialization.IDesignerSerializationManager)
            Me._manager = manager
        End Sub

        Public ReadOnly Property Manager() As System.ComponentModel.Design.Serialization.IDesignerSerializationManager
            Get
                Return Me._manager
            End Get
        End Property
    End Class

End Namespace
