' Stand-in for the control vendor's MaskedEditState flags (Infragistics.Win.UltraWinMaskedEdit), not in the code
' base. Written from the callers in Infragistics: the state a masked editor is in, for its key action mappings.
Namespace Infragistics.Win.UltraWinMaskedEdit

    <Flags()> _
    Public Enum MaskedEditState
        None = 0
        InEdit = 1
        FirstCharacter = 2
        LastCharacter = 4
        HasSelection = 8
        InsertMode = 16
    End Enum

End Namespace
