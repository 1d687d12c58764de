' Stand-in for the control vendor's KeyActionMappings (Infragistics.Win.UltraWinMaskedEdit), which is not in the code base.
' Written from the callers in Infragistics: the keys a masked editor maps to its actions, on the suite's KeyActionMappingsBase.
Namespace Infragistics.Win.UltraWinMaskedEdit

    Public Class KeyActionMappings
        Inherits KeyActionMappingsBase

        Public Sub New()
            MyBase.New(12)
        End Sub

        Public Overrides Sub LoadDefaultMappings()
            Dim mappings As KeyActionMapping() = New KeyActionMapping() { _
                New KeyActionMapping(Keys.Left, MaskedEditAction.PrevCharacter, 0, MaskedEditState.InEdit, SpecialKeys.Alt, 0), _
                New KeyActionMapping(Keys.Right, MaskedEditAction.NextCharacter, 0, MaskedEditState.InEdit, SpecialKeys.Alt, 0), _
                New KeyActionMapping(Keys.Home, MaskedEditAction.FirstCharacter, 0, MaskedEditState.InEdit, SpecialKeys.Alt, 0), _
                New KeyActionMapping(Keys.End, MaskedEditAction.LastCharacter, 0, MaskedEditState.InEdit, SpecialKeys.Alt, 0), _
                New KeyActionMapping(Keys.Delete, MaskedEditAction.Delete, 0, MaskedEditState.InEdit, SpecialKeys.All, 0), _
                New KeyActionMapping(Keys.Back, MaskedEditAction.Backspace, 0, MaskedEditState.InEdit, SpecialKeys.All, 0), _
                New KeyActionMapping(Keys.C, MaskedEditAction.Copy, 0, MaskedEditState.InEdit, SpecialKeys.Alt Or SpecialKeys.Shift, SpecialKeys.Ctrl), _
                New KeyActionMapping(Keys.X, MaskedEditAction.Cut, 0, MaskedEditState.InEdit, SpecialKeys.Alt Or SpecialKeys.Shift, SpecialKeys.Ctrl), _
                New KeyActionMapping(Keys.V, MaskedEditAction.Paste, 0, MaskedEditState.InEdit, SpecialKeys.Alt Or SpecialKeys.Shift, SpecialKeys.Ctrl), _
                New KeyActionMapping(Keys.A, MaskedEditAction.SelectAll, 0, MaskedEditState.InEdit, SpecialKeys.Alt Or SpecialKeys.Shift, SpecialKeys.Ctrl), _
                New KeyActionMapping(Keys.Insert, MaskedEditAction.ToggleInsertMode, 0, MaskedEditState.InEdit, SpecialKeys.All, 0) _
            }
            For Each mapping As KeyActionMapping In mappings
                Me.Add(mapping)
            Next
        End Sub

        Protected Overrides Function CreateActionStateMappingsCollection() As KeyActionMappingsBase.ActionStateMappingsCollection
            Dim values As Array = [Enum].GetValues(GetType(MaskedEditAction))
            Dim stateMappings As KeyActionMappingsBase.ActionStateMapping() = New KeyActionMappingsBase.ActionStateMapping(values.Length - 1) {}
            For i As Integer = 0 To values.Length - 1
                stateMappings(i) = New KeyActionMappingsBase.ActionStateMapping(CType(values.GetValue(i), MaskedEditAction), 0L, CLng(MaskedEditState.InEdit))
            Next
            Return New KeyActionMappingsBase.ActionStateMappingsCollection(stateMappings)
        End Function
    End Class

End Namespace
