' Stand-in part of the control vendor's SubObjectBase (Infragistics.Shared; the rest is stubs/Infragistics/Shared.vb):
' the ids of the changes every sub-object notifies. Written from the callers in Infragistics.
Namespace Infragistics.Shared

    Partial Public MustInherit Class SubObjectBase

        Public Enum NotifyId
            Key
            Tag
        End Enum
    End Class

End Namespace
