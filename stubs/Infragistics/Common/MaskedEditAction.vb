' Stand-in for the control vendor's MaskedEditAction enum (Infragistics.Win.UltraWinMaskedEdit), not in the code
' base. Written from the callers in Infragistics: the actions a masked editor performs.
Namespace Infragistics.Win.UltraWinMaskedEdit

    Public Enum MaskedEditAction
        PrevCharacter
        NextCharacter
        PrevSection
        NextSection
        FirstCharacter
        LastCharacter
        Delete
        Backspace
        Copy
        Cut
        Paste
        ToggleInsertMode
        SelectAll
        Undo
    End Enum

End Namespace
