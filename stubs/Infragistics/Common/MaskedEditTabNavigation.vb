' Stand-in for the control vendor's MaskedEditTabNavigation enum (Infragistics.Win.UltraWinMaskedEdit), not in the
' code base. Written from the callers in Infragistics: whether Tab moves to the next section or the next control.
Namespace Infragistics.Win.UltraWinMaskedEdit

    Public Enum MaskedEditTabNavigation
        NextControl
        NextSection
    End Enum

End Namespace
