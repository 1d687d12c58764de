' Stand-in for the control vendor's MaskMode enum (Infragistics.Win.UltraWinMaskedEdit), which is not in the code
' base. Written from the callers in Infragistics: what a masked text includes (input only, literals, prompts too).
Namespace Infragistics.Win.UltraWinMaskedEdit

    Public Enum MaskMode
        Raw
        IncludeLiterals
        IncludePromptChars
        IncludeBoth
        IncludeLiteralsWithPadding
    End Enum

End Namespace
