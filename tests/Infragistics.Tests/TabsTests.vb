' Tests of the control suite's tabs family (Infragistics): the example form, a tab control driven through its actions, then the
' rules the family rests on: tab selection and order, tab group moves, and the resolution of tab settings.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinTabbedMdi

Namespace InfragisticsTests

    Public Class TabsTests

        Private Shared Function NewTabControl(ByVal ParamArray names As String()) As UltraTabControl
            Dim tabControl As New UltraTabControl()
            tabControl.Size = New Size(300, 200)
            For Each name As String In names
                tabControl.Tabs.Add(name, name)
            Next
            Return tabControl
        End Function

        Private Shared Function NewMdiParent(ByVal documents As Integer, ByRef manager As UltraTabbedMdiManager) As Form
            Dim parent As New Form()
            parent.IsMdiContainer = True
            parent.ClientSize = New Size(500, 350)
            manager = New UltraTabbedMdiManager()
            manager.MdiParent = parent
            parent.Show()
            For i As Integer = 1 To documents
                Dim child As New Form()
                child.Text = "Document " & i.ToString()
                child.MdiParent = parent
                child.Show()
            Next
            Application.DoEvents()
            Return parent
        End Function

        <Fact>
        Public Sub ExampleForm_SelectsTabsAndGroupsTheMdiChildren()
            Using form As Form = InfragisticsExample.TabsExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim status As String = form.Controls("Status").Text
                Assert.Contains("Tab control: Details", status)
                Assert.Contains("Tab strip: Week", status)
                Assert.Contains("MDI: 2 tab groups", status)
                Dim tabControl As UltraTabControl = CType(form.Controls("TabControl"), UltraTabControl)
                Assert.True(tabControl.Tabs("Details").TabPage.Visible)
                Assert.False(tabControl.Tabs("General").TabPage.Visible)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_TabRowsArePaintedInTheControlsBackColor()
            Using form As Form = InfragisticsExample.TabsExample.BuildForm()
                form.Show()
                Application.DoEvents()
                For Each name As String In New String() {"TabControl", "TabStrip"}
                    Dim control As Control = form.Controls(name)
                    Using shot As New Bitmap(control.Width, control.Height)
                        control.DrawToBitmap(shot, New Rectangle(Point.Empty, control.Size))
                        ' Right of the last tab, in the tabs' row.
                        Assert.Equal(control.BackColor.ToArgb(), shot.GetPixel(control.Width - 4, 6).ToArgb())
                    End Using
                Next
            End Using
        End Sub

        <Fact>
        Public Sub UltraTabControl_PerformAction_SelectsNextAndPreviousTabsAndShowsTheirPages()
            Dim tabControl As UltraTabControl = NewTabControl("A", "B", "C")
            Using form As New Form()
                form.Controls.Add(tabControl)
                form.Show()
                Application.DoEvents()
                tabControl.SelectedTab = tabControl.Tabs("A")
                Assert.True(tabControl.PerformAction(UltraTabControlAction.SelectNextTab))
                Assert.Same(tabControl.Tabs("B"), tabControl.SelectedTab)
                Assert.True(tabControl.Tabs("B").TabPage.Visible)
                Assert.True(tabControl.PerformAction(UltraTabControlAction.SelectLastTab))
                Assert.Same(tabControl.Tabs("C"), tabControl.SelectedTab)
                Assert.True(tabControl.PerformAction(UltraTabControlAction.SelectPreviousTab))
                Assert.Same(tabControl.Tabs("B"), tabControl.SelectedTab)
            End Using
        End Sub

        <Fact>
        Public Sub SelectedTabChanging_CancelKeepsTheSelectedTab()
            Dim tabControl As UltraTabControl = NewTabControl("A", "B")
            Using form As New Form()
                form.Controls.Add(tabControl)
                form.Show()
                Application.DoEvents()
                tabControl.SelectedTab = tabControl.Tabs("A")
                AddHandler tabControl.SelectedTabChanging, Sub(s, e) e.Cancel = True
                tabControl.SelectedTab = tabControl.Tabs("B")
                Assert.Same(tabControl.Tabs("A"), tabControl.SelectedTab)
            End Using
        End Sub

        <Fact>
        Public Sub VisibleIndex_MovesTheTabInTheVisibleOrder_AndHiddenTabsAreSkipped()
            Dim tabControl As UltraTabControl = NewTabControl("A", "B", "C")
            Using form As New Form()
                form.Controls.Add(tabControl)
                form.Show()
                Application.DoEvents()
                tabControl.Tabs("C").VisibleIndex = 0
                Assert.Equal(New String() {"C", "A", "B"}, tabControl.VisibleTabs.Cast(Of UltraTab)().Select(Function(t) t.Key).ToArray())
                tabControl.Tabs("A").Visible = False
                Assert.Equal(-1, tabControl.Tabs("A").VisibleIndex)
                Assert.Equal(1, tabControl.Tabs("B").VisibleIndex)
            End Using
        End Sub

        <Fact>
        Public Sub TabbedMdi_ChildFormsBecomeTabs_AndMoveBetweenGroups()
            Dim manager As UltraTabbedMdiManager = Nothing
            Using parent As Form = NewMdiParent(3, manager)
                Assert.Equal(1, manager.TabGroups.Count)
                Assert.Equal(3, manager.TabGroups(0).Tabs.Count)
                Dim third As MdiTab = manager.TabFromForm(parent.MdiChildren(2))
                Dim newGroup As MdiTabGroup = third.MoveToNewGroup()
                Assert.Equal(2, manager.TabGroups.Count)
                Assert.Same(newGroup, third.TabGroup)
                Assert.Equal(2, manager.TabGroups(0).Tabs.Count)
                ' Moving the only tab back empties its group, which goes away.
                Assert.True(third.MoveToGroup(manager.TabGroups(0)))
                Assert.Equal(1, manager.TabGroups.Count)
                Assert.Equal(3, manager.TabGroups(0).Tabs.Count)
                manager.Dispose()
            End Using
        End Sub

        <Fact>
        Public Sub MdiTabSettingsResolved_TabOverridesGroupOverridesManager()
            Dim manager As UltraTabbedMdiManager = Nothing
            Using parent As Form = NewMdiParent(2, manager)
                Dim first As MdiTab = manager.TabFromForm(parent.MdiChildren(0))
                Dim second As MdiTab = manager.TabFromForm(parent.MdiChildren(1))
                manager.TabSettings.AllowClose = DefaultableBoolean.False
                Assert.False(first.SettingsResolved.AllowClose)
                first.TabGroup.TabSettings.AllowClose = DefaultableBoolean.True
                Assert.True(second.SettingsResolved.AllowClose)
                second.Settings.AllowClose = DefaultableBoolean.False
                Assert.False(second.SettingsResolved.AllowClose)
                Assert.True(first.SettingsResolved.AllowClose)
                manager.Dispose()
            End Using
        End Sub

        <Fact>
        Public Sub SaveAsXml_OverALongerLayoutFile_LeavesWellFormedXml()
            Dim manager As UltraTabbedMdiManager = Nothing
            Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "TabsTests_layout_" & Guid.NewGuid().ToString("N") & ".xml")
            Using parent As Form = NewMdiParent(3, manager)
                Try
                    manager.TabFromForm(parent.MdiChildren(1)).MoveToNewGroup()
                    manager.TabFromForm(parent.MdiChildren(2)).MoveToNewGroup()
                    manager.SaveAsXml(path)
                    manager.TabFromForm(parent.MdiChildren(1)).MoveToGroup(manager.TabGroups(0))
                    manager.TabFromForm(parent.MdiChildren(2)).MoveToGroup(manager.TabGroups(0))
                    manager.SaveAsXml(path)
                    ' The shorter layout must be the whole file: nothing of the longer one may follow it.
                    Dim document As New System.Xml.XmlDocument()
                    document.Load(path)
                Finally
                    System.IO.File.Delete(path)
                    manager.Dispose()
                End Try
            End Using
        End Sub

        <Fact>
        Public Sub TabGroupExtent_WhenTheNeighbourWouldShrinkBelowItsMinimum_KeepsTheGroupsTotal()
            Dim manager As UltraTabbedMdiManager = Nothing
            Using parent As Form = NewMdiParent(2, manager)
                manager.TabFromForm(parent.MdiChildren(1)).MoveToNewGroup()
                Dim first As MdiTabGroup = manager.TabGroups(0)
                Dim second As MdiTabGroup = manager.TabGroups(1)
                Dim total As Integer = first.Extent + second.Extent
                first.Extent = total + 100
                Assert.Equal(total, first.Extent + second.Extent)
                Assert.True(second.Extent > 0)
                manager.Dispose()
            End Using
        End Sub

        <Fact>
        Public Sub MdiTabGroupSettings_Reset_RestoresMaxTabWidth()
            Using manager As New UltraTabbedMdiManager()
                manager.TabGroupSettings.MaxTabWidth = 120
                manager.TabGroupSettings.Reset()
                Assert.False(manager.TabGroupSettings.ShouldSerialize())
            End Using
        End Sub

        <Fact>
        Public Sub BoundTabStrip_ToAFilledList_HasATabForEachItem()
            Using form As New Form()
                Dim tabStrip As New UltraTabStripControl()
                form.Controls.Add(tabStrip)
                form.Show()
                Dim items As New System.ComponentModel.BindingList(Of String)(New List(Of String)(New String() {"A", "B", "C"}))
                tabStrip.SetDataBinding(items, Nothing)
                Application.DoEvents()
                Assert.Equal(3, tabStrip.VisibleTabs.Count)
                Assert.Same(tabStrip.Tabs(1), tabStrip.VisibleTabs(1))
                ' A tab made for an item inserted later is followed like the others: hiding it leaves three visible.
                items.Insert(0, "Z")
                Application.DoEvents()
                Assert.Equal(4, tabStrip.Tabs.VisibleTabsCount)
                tabStrip.Tabs(0).Visible = False
                Assert.Equal(3, tabStrip.Tabs.VisibleTabsCount)
                ' A replaced item's old tab is let go: hiding it no longer changes the count.
                Dim oldTab As UltraTab = tabStrip.Tabs(3)
                items(3) = "Y"
                items.ResetBindings()
                Application.DoEvents()
                Assert.NotSame(oldTab, tabStrip.Tabs(3))
                oldTab.Visible = False
                Assert.Equal(3, tabStrip.Tabs.VisibleTabsCount)
            End Using
        End Sub

        <Fact>
        Public Sub BoundTabStrip_ClearVisibleOrderSerializers_BeforeTheTabsAreCreated_DoesNotThrow()
            Dim items As New ArrayList()
            Using form As New Form()
                Dim tabStrip As New UltraTabStripControl()
                form.Controls.Add(tabStrip)
                form.Show()
                tabStrip.SetDataBinding(items, Nothing)
                Application.DoEvents()
                ' The bound list grows without telling the strip: the tabs' own list has no slots yet.
                items.AddRange(New String() {"A", "B", "C"})
                GetType(UltraTabsCollection).GetMethod("ClearVisibleOrderSerializers", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(tabStrip.Tabs, Nothing)
            End Using
        End Sub
    End Class

End Namespace
