' The constructor of UltraCombo (Infragistics' UltraWinGrid/UltraCombo.vb) that its parameterless constructor calls but that
' no file of the code base holds: it validates the licence as the suite's other controls do, and keeps the value list
' owner the combo activates itself for when created.
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraCombo

        Public Sub New(ByVal valueListOwner As IValueListOwner)
            MyBase.New()
            Me._license = TryCast(LicenseManager.Validate(GetType(UltraCombo), Me), UltraLicense)
            Me.valueListOwner = valueListOwner
        End Sub
    End Class

End Namespace
