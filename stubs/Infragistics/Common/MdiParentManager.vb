' Stand-in for the control vendor's MdiParentManager (Infragistics.Win.UltraWinTabs), which is not in the code base:
' where components find the tabbed MDI manager of an MDI parent form: the managers register their forms here.
' Written from the callers in Infragistics.
Namespace Infragistics.Win.UltraWinTabs

    Public NotInheritable Class MdiParentManager
        Private Sub New()
        End Sub

        Private Shared ReadOnly _managers As New Dictionary(Of Form, ITabbedMdiManager)()

        ''' <summary>The tabbed MDI manager of the form (Nothing: none).</summary>
        Public Shared Function GetTabbedMdiManager(ByVal form As Form) As ITabbedMdiManager
            Dim manager As ITabbedMdiManager = Nothing
            If form IsNot Nothing Then
                SyncLock _managers
                    _managers.TryGetValue(form, manager)
                End SyncLock
            End If
            Return manager
        End Function

        ''' <summary>Records the manager of an MDI parent form.</summary>
        Public Shared Sub RegisterTabbedMdiManager(ByVal manager As ITabbedMdiManager, ByVal form As Form)
            If form Is Nothing Then Return
            SyncLock _managers
                _managers(form) = manager
            End SyncLock
        End Sub

        Public Shared Sub UnregisterTabbedMdiManager(ByVal manager As ITabbedMdiManager, ByVal form As Form)
            If form Is Nothing Then Return
            SyncLock _managers
                Dim current As ITabbedMdiManager = Nothing
                If _managers.TryGetValue(form, current) AndAlso current Is manager Then _managers.Remove(form)
            End SyncLock
        End Sub
    End Class

End Namespace
