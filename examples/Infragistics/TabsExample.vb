' Example of the control suite's tabs family (Infragistics): a tab control with pages, a tab strip, and an MDI parent whose
' child forms the tabbed MDI manager shows as tabs in two tab groups, created on forms and driven through their own
' code.
' Run: xvfb-run -a mono bin/Debug/net48/Infragistics.Example.exe Tabs [--close]
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinTabbedMdi

Namespace InfragisticsExample

    Public Module TabsExample

        Public Function BuildForm() As Form
            Dim form As New Form()
            form.Text = "Infragistics tabs family"
            form.ClientSize = New Size(640, 420)

            Dim status As New Label()
            status.Name = "Status"
            status.Location = New Point(330, 10)
            status.Size = New Size(300, 120)
            form.Controls.Add(status)

            ' A tab control: each tab has a page holding its own controls.
            Dim tabControl As New UltraTabControl()
            tabControl.Name = "TabControl"
            tabControl.Location = New Point(10, 10)
            tabControl.Size = New Size(300, 200)
            For Each name As String In New String() {"General", "Details", "Notes"}
                Dim tab As UltraTab = tabControl.Tabs.Add(name, name)
                Dim label As New Label()
                label.Text = name & " page"
                label.Location = New Point(10, 10)
                tab.TabPage.Controls.Add(label)
            Next
            AddHandler tabControl.SelectedTabChanged, Sub(s, e) status.Text &= "Tab control: " & e.Tab.Text & Environment.NewLine
            form.Controls.Add(tabControl)

            ' A tab strip: tabs without pages.
            Dim strip As New UltraTabStripControl()
            strip.Name = "TabStrip"
            strip.Location = New Point(10, 220)
            strip.Size = New Size(300, 60)
            For Each name As String In New String() {"Day", "Week", "Month"}
                strip.Tabs.Add(name, name)
            Next
            AddHandler strip.SelectedTabChanged, Sub(s, e) status.Text &= "Tab strip: " & e.Tab.Text & Environment.NewLine
            form.Controls.Add(strip)

            ' An MDI parent: the tabbed MDI manager shows its child forms as tabs, in groups.
            Dim mdiButton As New Button()
            mdiButton.Name = "OpenMdi"
            mdiButton.Text = "Tabbed MDI"
            mdiButton.Location = New Point(330, 140)
            AddHandler mdiButton.Click, Sub(s, e)
                                            Dim parent As Form = BuildMdiParent()
                                            AddHandler form.Disposed, Sub(f, a) parent.Dispose()
                                            parent.Show()
                                            Dim manager As UltraTabbedMdiManager = CType(parent.Tag, UltraTabbedMdiManager)
                                            manager.TabFromForm(parent.MdiChildren(2)).MoveToNewGroup()
                                            status.Text &= "MDI: " & manager.TabGroups.Count.ToString() & " tab groups" & Environment.NewLine
                                        End Sub
            form.Controls.Add(mdiButton)

            ' Once shown: the tab control and the strip select their second tabs, and the MDI parent opens with its third
            ' document moved to a tab group of its own.
            AddHandler form.Shown, Sub(s, e)
                                       tabControl.SelectedTab = tabControl.Tabs("Details")
                                       strip.SelectedTab = strip.Tabs("Week")
                                       mdiButton.PerformClick()
                                   End Sub
            Return form
        End Function

        ''' <summary>An MDI parent with three child forms managed as tabs by a tabbed MDI manager.</summary>
        Public Function BuildMdiParent() As Form
            Dim parent As New Form()
            parent.Text = "Tabbed MDI"
            parent.IsMdiContainer = True
            parent.ClientSize = New Size(500, 350)
            Dim manager As New UltraTabbedMdiManager()
            manager.MdiParent = parent
            parent.Tag = manager
            AddHandler parent.Disposed, Sub(s, e) manager.Dispose()
            For i As Integer = 1 To 3
                Dim child As New Form()
                child.Text = "Document " & i.ToString()
                child.MdiParent = parent
                child.Show()
            Next
            Return parent
        End Function

    End Module

End Namespace
