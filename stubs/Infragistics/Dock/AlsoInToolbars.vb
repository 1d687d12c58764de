' Stand-in part of the control vendor's NativeWindowMethods (Infragistics.Win): two calls the dock manager shares with
' the toolbars manager. The same stand in stubs/Infragistics/Toolbars/NativeWindowMethods.vb: App.vbproj leaves this
' file out when the Toolbars family is built. Written from the callers in UltraWinDock.

Namespace Infragistics.Win

    Partial Friend NotInheritable Class NativeWindowMethods

        Friend Shared Sub CloseForm(ByVal form As Form)
            form.Close()
        End Sub

        ''' <summary>Hides the tree's tool tip so the next hover shows it afresh.</summary>
        Friend Shared Sub ResetTreeTooltips(ByVal tree As TreeView)
            If tree IsNot Nothing AndAlso tree.ShowNodeToolTips Then
                tree.ShowNodeToolTips = False
                tree.ShowNodeToolTips = True
            End If
        End Sub
    End Class

End Namespace
