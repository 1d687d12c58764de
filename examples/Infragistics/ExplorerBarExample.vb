' Example of the control suite's explorer bar family (Infragistics): an explorer bar with groups and items, and one in the
' navigation pane style, created on a form and driven through their own code.
' Run: xvfb-run -a mono bin/Debug/net48/Infragistics.Example.exe ExplorerBar [--close]
Imports Infragistics.Win.UltraWinExplorerBar

Namespace InfragisticsExample

    Public Module ExplorerBarExample

        Public Function BuildForm() As Form
            Dim form As New Form()
            form.Text = "Infragistics explorer bar family"
            form.ClientSize = New Size(640, 420)

            Dim status As New Label()
            status.Name = "Status"
            status.Location = New Point(440, 10)
            status.Size = New Size(190, 60)
            form.Controls.Add(status)

            ' An explorer bar: expandable groups of items; the second group holds state buttons.
            Dim bar As New UltraExplorerBar()
            bar.Name = "ExplorerBar"
            bar.Location = New Point(10, 10)
            bar.Size = New Size(200, 400)
            Dim tasks As UltraExplorerBarGroup = bar.Groups.Add("Tasks", "Tasks")
            tasks.Items.Add("New", "New note")
            tasks.Items.Add("Open", "Open note")
            Dim views As UltraExplorerBarGroup = bar.Groups.Add("Views", "Views")
            views.Settings.Style = GroupStyle.SmallImagesWithText
            views.ItemSettings.Style = ItemStyle.StateButton
            views.Items.Add("Day", "Day")
            views.Items.Add("Week", "Week")
            AddHandler bar.ItemClick, Sub(s, e) status.Text = "Clicked " & e.Item.Text
            form.Controls.Add(bar)

            ' The navigation pane style: one group's items shown at a time, the group headers below.
            Dim pane As New UltraExplorerBar()
            pane.Name = "NavigationPane"
            pane.Style = UltraExplorerBarStyle.OutlookNavigationPane
            pane.Location = New Point(220, 10)
            pane.Size = New Size(200, 400)
            For Each name As String In New String() {"Mail", "Calendar", "Contacts"}
                Dim group As UltraExplorerBarGroup = pane.Groups.Add(name, name)
                group.Items.Add(name & "1", name & " item 1")
                group.Items.Add(name & "2", name & " item 2")
            Next
            AddHandler pane.SelectedGroupChanged, Sub(s, e) status.Text &= Environment.NewLine & "Selected " & e.Group.Text
            form.Controls.Add(pane)

            ' Once shown: the keyboard's action mappings activate the first item and click it, the Views
            ' group collapses, and the navigation pane selects its second group.
            AddHandler form.Shown, Sub(s, e)
                                       bar.ActiveItem = tasks.Items(0)
                                       bar.PerformAction(UltraExplorerBarAction.ClickActiveItem)
                                       views.Expanded = False
                                       pane.SelectedGroup = pane.Groups(1)
                                   End Sub
            Return form
        End Function

    End Module

End Namespace
