' Stand-in for the control vendor's AccessibleObjectWrapper (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: an accessible object that code handles through its AccessibleObject.
Namespace Infragistics.Win

    Public Class AccessibleObjectWrapper
        Inherits AccessibleObject

        Public Sub New()
        End Sub

        Public ReadOnly Property AccessibleObject() As AccessibleObject
            Get
                Return Me
            End Get
        End Property

        Public Shared Function FromAccessibleObject(ByVal accessibleObject As AccessibleObject) As AccessibleObjectWrapper
            Return TryCast(accessibleObject, AccessibleObjectWrapper)
        End Function

        Protected Overridable ReadOnly Property CanPerformDefaultAction() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overridable Function GetMarshallingControl() As Control
            Return Nothing
        End Function
    End Class

End Namespace
