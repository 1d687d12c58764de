' Stand-in for the control vendor's KeyActionMapping (Infragistics.Win.UltraWinMaskedEdit), which is not in the code base.
' Written from the callers in Infragistics: one key a masked editor maps to an action, on the suite's KeyActionMappingsBase.
Namespace Infragistics.Win.UltraWinMaskedEdit

    Public Class KeyActionMapping
        Inherits KeyActionMappingBase

        Public Sub New(ByVal keyCode As Keys, ByVal actionCode As MaskedEditAction, ByVal stateDisallowed As MaskedEditState, ByVal stateRequired As MaskedEditState, ByVal specialKeysDisallowed As SpecialKeys, ByVal specialKeysRequired As SpecialKeys)
            MyBase.New(keyCode, actionCode, CLng(stateDisallowed), CLng(stateRequired), specialKeysDisallowed, specialKeysRequired)
        End Sub
    End Class

End Namespace
