' Stand-in part of the dock manager (Infragistics.Win.UltraWinDock.UltraDockManager; the rest is the code base's
' UltraDockManager*.vb): members its files call that no file holds. Written from the callers in UltraWinDock.

Namespace Infragistics.Win.UltraWinDock

    Partial Public Class UltraDockManager

        ''' <summary>A rectangle in the host control's client coordinates, in screen coordinates.</summary>
        Friend Function RectangleToScreen(ByVal rect As Rectangle) As Rectangle
            If Me.HostControl Is Nothing Then Return rect
            Return Me.HostControl.RectangleToScreen(rect)
        End Function

        ''' <summary>The font a tab manager measures its tabs with: the host control's font.</summary>
        Friend Function CreateMetricsFont(ByVal tabManager As TabManagerBase) As Font
            Dim font As Font = If(Me.HostControl Is Nothing, Control.DefaultFont, Me.HostControl.Font)
            Return CType(font.Clone(), Font)
        End Function

        ''' <summary>Every tab manager (the groups' and the unpinned tab areas') redoes what the change asks.</summary>
        Friend Sub DirtyTabManagers(ByVal changeType As Utilities.TabManagerChangeType)
            If changeType = Utilities.TabManagerChangeType.None Then Return
            For Each dockArea As DockAreaPane In Me.DockAreas
                dockArea.DirtyTabInfo(changeType, True)
            Next
            Me.DirtyUnpinnedTabManagers(changeType)
        End Sub

        Friend Sub DirtyUnpinnedTabManagers(ByVal changeType As Utilities.TabManagerChangeType)
            If changeType = Utilities.TabManagerChangeType.None OrElse Not Me.HasUnpinnedTabAreas Then Return
            For Each tabArea As UnpinnedTabArea In Me.UnpinnedTabAreas
                If tabArea Is Nothing Then Continue For
                For Each tabManager As UnpinnedTabManager In tabArea.TabGroups
                    tabManager.DirtyTabInfo(changeType)
                Next
                tabArea.Invalidate()
            Next
        End Sub

        ''' <summary>True when the manager's controls may take AllowDrop (not at design time, where the designer uses drag and drop).</summary>
        Private ReadOnly Property CanSetAllowDrop() As Boolean
            Get
                Return Not Me.IsDesignMode
            End Get
        End Property

        ''' <summary>Gives AllowDrop to every control the manager created.</summary>
        Private Sub InitializeAllowDrop(ByVal allowDrop As Boolean)
            If Not Me.CanSetAllowDrop Then Return
            For Each list As ArrayList In New ArrayList() {Me.WindowDockingAreas, Me.FloatingWindows, Me.DockableWindows, Me.MdiChildForms}
                If list Is Nothing Then Continue For
                For Each control As Control In list
                    Me.InitializeAllowDrop(control, allowDrop)
                Next
            Next
        End Sub

        Private Sub InitializeAllowDrop(ByVal control As Control, ByVal allowDrop As Boolean)
            If control IsNot Nothing AndAlso Not control.IsDisposed Then control.AllowDrop = allowDrop
        End Sub

        ''' <summary>
        ''' Fills the default context menu for the pane under the mouse: hide, float/dock, auto hide and (for panes
        ''' that may be MDI children) tabbed document; the items run through OnMenuItemClick.
        ''' </summary>
        Private Sub OnMenuPopup(ByVal sender As Object, ByVal e As EventArgs)
            Dim menu As IGControls.IGContextMenu = TryCast(sender, IGControls.IGContextMenu)
            If menu Is Nothing Then Return
            menu.MenuItems.Clear()

            Dim pane As DockablePaneBase = Me.PaneFromPosition(Control.MousePosition, False)
            If pane Is Nothing Then
                Dim window As DockableWindow = TryCast(menu.SourceControl, DockableWindow)
                If window IsNot Nothing Then pane = window.Pane
            End If
            If pane Is Nothing Then Return

            Dim settings As PaneSettingsResolved = pane.SettingsResolved
            If settings.AllowFloating <> DefaultableBoolean.False OrElse (pane.DockedState = DockedState.Floating) Then
                Me.AddMenuItem(menu, If((pane.DockedState = DockedState.Floating), "Dockable", "Floating"), pane, MenuItemAction.Float, (pane.DockedState = DockedState.Floating))
            End If
            If settings.AllowPin <> DefaultableBoolean.False AndAlso Not (pane.DockedState = DockedState.Floating) Then
                Me.AddMenuItem(menu, "Auto Hide", pane, MenuItemAction.AutoHide, pane.IsUnpinned)
            End If
            Dim controlPane As DockableControlPane = TryCast(pane, DockableControlPane)
            If controlPane IsNot Nothing AndAlso settings.CanDisplayAsMdiChild = DefaultableBoolean.True Then
                Me.AddMenuItem(menu, "Tabbed Document", pane, MenuItemAction.MdiChild, controlPane.IsMdiChild)
            End If
            If settings.AllowClose <> DefaultableBoolean.False Then
                Me.AddMenuItem(menu, "Hide", pane, MenuItemAction.Hide, False)
            End If
        End Sub

        Private Sub AddMenuItem(ByVal menu As Menu, ByVal text As String, ByVal pane As DockablePaneBase, ByVal action As MenuItemAction, ByVal isChecked As Boolean)
            Dim item As New IGControls.IGMenuItem(text, Me.MenuItemClickHandler)
            item.Tag = New MenuItemInfo(pane, action)
            item.Checked = isChecked
            menu.MenuItems.Add(item)
        End Sub

    End Class

End Namespace
