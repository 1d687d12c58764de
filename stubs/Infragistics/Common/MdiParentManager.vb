' Stand-in for the control vendor's MdiParentManager (Infragistics.Win.UltraWinTabs), which is not in the code base:
' where components find the tabbed MDI manager of an MDI parent form. Written from the callers in 003; no tabbed MDI
' manager of the vendor's runs here, so a form has none.
Namespace Infragistics.Win.UltraWinTabs

    Public NotInheritable Class MdiParentManager
        Private Sub New()
        End Sub

        ''' <summary>The tabbed MDI manager of the form (Nothing: none).</summary>
        Public Shared Function GetTabbedMdiManager(ByVal form As Form) As ITabbedMdiManager
            Return Nothing
        End Function
    End Class

End Namespace
