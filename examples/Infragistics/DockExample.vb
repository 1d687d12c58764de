' Example of the control suite's dock family (Infragistics): an UltraDockManager that docks panes around a client area (a
' tab group on the left, an unpinned pane on the bottom edge, a floating window) and an UltraContextMenuManager
' whose menu is the form's context menu.
' Run: xvfb-run -a mono bin/Debug/net48/Infragistics.Example.exe Dock [--close]
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinDock.Menus

Namespace InfragisticsExample

    Public Module DockExample

        Public Function BuildForm() As Form
            Dim form As New Form()
            form.Text = "Infragistics dock family"
            form.ClientSize = New Size(760, 480)

            ' The client area: whatever the docked panes leave.
            Dim client As New TextBox()
            client.Name = "ClientArea"
            client.Multiline = True
            client.Text = "Client area"
            client.Dock = DockStyle.Fill
            form.Controls.Add(client)

            Dim solution As New TreeView()
            solution.Name = "Solution"
            solution.Text = "Solution"
            solution.Nodes.Add("Project").Nodes.Add("Form1.vb")
            Dim classes As New ListBox()
            classes.Name = "Classes"
            classes.Text = "Classes"
            classes.Items.AddRange(New Object() {"Form1", "Module1"})
            Dim output As New TextBox()
            output.Name = "Output"
            output.Text = "Output"
            output.Multiline = True
            Dim properties As New PropertyGrid()
            properties.Name = "Properties"
            properties.Text = "Properties"
            properties.SelectedObject = client

            Dim dockManager As New UltraDockManager()
            dockManager.HostControl = form
            ' Two panes as tabs of one group on the left edge, the output on the bottom edge, the property grid
            ' floating.
            Dim left As DockAreaPane = dockManager.DockControls(New Control() {solution, classes}, DockedLocation.DockedLeft, ChildPaneStyle.TabGroup)
            left.Size = New Size(200, 300)
            dockManager.DockControls(New Control() {output}, DockedLocation.DockedBottom, ChildPaneStyle.HorizontalSplit)
            Dim floating As DockAreaPane = dockManager.DockControls(New Control() {properties}, DockedLocation.Floating, ChildPaneStyle.HorizontalSplit)
            floating.FloatingLocation = New Point(form.Left + 500, form.Top + 100)
            floating.Size = New Size(260, 300)
            ' The output pane slides in from a tab on the bottom edge.
            dockManager.PaneFromControl(output).Unpin()

            ' The context menu manager's menu, shown by the form (right click on the client area).
            Dim menuManager As New UltraContextMenuManager()
            Dim menu As UltraContextMenuManager.UltraContextMenu = menuManager.ContextMenu
            Dim outputPane As DockableControlPane = dockManager.PaneFromControl(output)
            Dim propertiesPane As DockableControlPane = dockManager.PaneFromControl(properties)
            Dim pinOutput As New UltraMenuItem("Pin the output", Sub(s, e) outputPane.Pin())
            Dim unpinOutput As New UltraMenuItem("Unpin the output", Sub(s, e) outputPane.Unpin())
            Dim toggleProperties As New UltraMenuItem("Dock or float the properties", Sub(s, e) propertiesPane.ToggleDockState())
            menu.MenuItems.AddRange(New MenuItem() {pinOutput, unpinOutput, toggleProperties})
            client.ContextMenu = menu
            form.Tag = New Object() {dockManager, menuManager}
            Return form
        End Function

    End Module

End Namespace
