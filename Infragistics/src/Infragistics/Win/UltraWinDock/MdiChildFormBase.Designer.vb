Namespace Infragistics.Win.UltraWinDock

    Partial Class MdiChildFormBase
        Inherits System.Windows.Forms.Form

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If (disposing) Then
                If (Not Me._dockableMenuItem Is Nothing) Then
                    Me._dockableMenuItem.Dispose()
                    Me._dockableMenuItem = Nothing
                End If
                If (Not Me._hideMenuItem Is Nothing) Then
                    Me._hideMenuItem.Dispose()
                    Me._hideMenuItem = Nothing
                End If
                If (Not Me._floatingMenuItem Is Nothing) Then
                    Me._floatingMenuItem.Dispose()
                    Me._floatingMenuItem = Nothing
                End If

                If (Not Me._manager Is Nothing) Then
                    RemoveHandler Me._manager.PropertyChanged, AddressOf Me.OnDockManagerPropertyChanged
                End If

                If (Not Me._pane Is Nothing) Then
                    RemoveHandler Me._pane.SubObjectPropChanged, AddressOf Me.OnSubObjectPropChanged
                End If
            End If

            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
