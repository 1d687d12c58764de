' Tests of the control suite's explorer bar family (Infragistics): the example form, a click on an item, then the rules the
' family rests on: group expansion, item selection, key action mappings and the resolution of settings.
Imports System.Reflection
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinExplorerBar

Namespace InfragisticsTests

    Public Class ExplorerBarTests

        Private Shared Function ShowOnForm(ByVal bar As UltraExplorerBar) As Form
            Dim form As New Form()
            form.ClientSize = New Size(300, 400)
            bar.Bounds = New Rectangle(0, 0, 200, 400)
            form.Controls.Add(bar)
            form.Show()
            Application.DoEvents()
            bar.Refresh()
            Return form
        End Function

        Private Shared Function NewBar(ByVal ParamArray groups As String()) As UltraExplorerBar
            Dim bar As New UltraExplorerBar()
            For Each name As String In groups
                Dim group As UltraExplorerBarGroup = bar.Groups.Add(name, name)
                group.Items.Add(name & "1", name & " one")
                group.Items.Add(name & "2", name & " two")
            Next
            Return bar
        End Function

        Private Shared Sub SendKey(ByVal control As Control, ByVal key As Keys)
            Dim m As MethodInfo = GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic)
            m.Invoke(control, New Object() {New KeyEventArgs(key)})
        End Sub

        <Fact>
        Public Sub ExampleForm_ClicksAnItemAndSelectsANavigationGroup()
            Using form As Form = InfragisticsExample.ExplorerBarExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim bar As UltraExplorerBar = CType(form.Controls("ExplorerBar"), UltraExplorerBar)
                Dim pane As UltraExplorerBar = CType(form.Controls("NavigationPane"), UltraExplorerBar)
                Assert.Equal(UltraExplorerBarStyle.OutlookNavigationPane, pane.Style)
                Assert.Contains("Clicked New note", form.Controls("Status").Text)
                Assert.Contains("Selected Calendar", form.Controls("Status").Text)
                Assert.False(bar.Groups("Views").Expanded)
                Assert.Same(pane.Groups(1), pane.SelectedGroup)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_ClickOnANavigationPaneHeader_SelectsAndShowsItsGroup()
            Using form As Form = InfragisticsExample.ExplorerBarExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim pane As UltraExplorerBar = CType(form.Controls("NavigationPane"), UltraExplorerBar)
                Dim contacts As UltraExplorerBarGroup = pane.Groups("Contacts")
                Dim header As UIElement = pane.UIElement.GetDescendant(GetType(UltraExplorerBarGroupHeaderUIElement), contacts)
                Dim x As Integer = header.Rect.X + header.Rect.Width \ 2, y As Integer = header.Rect.Y + header.Rect.Height \ 2
                MiscControlsTests.SendMouse(pane, "OnMouseDown", x, y)
                MiscControlsTests.SendMouse(pane, "OnMouseUp", x, y)
                Assert.Same(contacts, pane.SelectedGroup)
                Assert.Contains("Selected Contacts", form.Controls("Status").Text)
                ' The current group area lays out the group's items.
                pane.Refresh()
                Assert.Same(contacts, pane.NavigationCurrentGroupAreaUIElement.Group)
                Assert.NotNull(contacts.Items(0).UIElement)
            End Using
        End Sub

        <Fact>
        Public Sub UltraExplorerBar_MouseClickOnItem_ActivatesItAndFiresItemClick()
            Dim bar As UltraExplorerBar = NewBar("A", "B")
            Dim clicked As UltraExplorerBarItem = Nothing
            AddHandler bar.ItemClick, Sub(s, e) clicked = e.Item
            Using form As Form = ShowOnForm(bar)
                Dim target As UltraExplorerBarItem = bar.Groups("B").Items(1)
                Dim rect As Rectangle = target.UIElement.Rect
                Dim x As Integer = rect.Left + rect.Width \ 2
                Dim y As Integer = rect.Top + rect.Height \ 2
                MiscControlsTests.SendMouse(bar, "OnMouseDown", x, y)
                MiscControlsTests.SendMouse(bar, "OnMouseUp", x, y)
                Assert.Same(target, clicked)
                Assert.Same(target, bar.ActiveItem)
            End Using
        End Sub

        <Fact>
        Public Sub GroupExpansion_FiresCancelableEventsAroundTheChange()
            Dim bar As UltraExplorerBar = NewBar("A")
            bar.AnimationEnabled = False
            Dim events As New List(Of String)()
            AddHandler bar.GroupCollapsing, Sub(s, e) events.Add("Collapsing")
            AddHandler bar.GroupCollapsed, Sub(s, e) events.Add("Collapsed")
            AddHandler bar.GroupExpanding, Sub(s, e)
                                               events.Add("Expanding")
                                               e.Cancel = True
                                           End Sub
            Using form As Form = ShowOnForm(bar)
                Dim group As UltraExplorerBarGroup = bar.Groups(0)
                group.Expanded = False
                Assert.False(group.Expanded)
                ' A canceled GroupExpanding leaves the group collapsed.
                group.Expanded = True
                Assert.False(group.Expanded)
                Assert.Equal(New String() {"Collapsing", "Collapsed", "Expanding"}, events.ToArray())
            End Using
        End Sub

        <Fact>
        Public Sub StateButtons_CheckingOneUnchecksTheOtherAsTheCheckStyleSays()
            Dim bar As UltraExplorerBar = NewBar("A", "B")
            bar.ItemSettings.Style = ItemStyle.StateButton
            Using form As Form = ShowOnForm(bar)
                Dim a1 As UltraExplorerBarItem = bar.Groups("A").Items(0)
                Dim a2 As UltraExplorerBarItem = bar.Groups("A").Items(1)
                Dim b1 As UltraExplorerBarItem = bar.Groups("B").Items(0)
                bar.StateButtonCheckStyle = StateButtonCheckStyle.ExclusiveWithinGroup
                a1.Checked = True
                b1.Checked = True
                a2.Checked = True
                Assert.False(a1.Checked)
                Assert.True(a2.Checked)
                Assert.True(b1.Checked)
                bar.StateButtonCheckStyle = StateButtonCheckStyle.ExclusiveWithinControl
                a1.Checked = True
                Assert.False(a2.Checked)
                Assert.False(b1.Checked)
            End Using
        End Sub

        <Fact>
        Public Sub KeyActionMappings_DecideTheActionFromTheControlsState()
            Dim mappings As New UltraExplorerBarKeyActionMappingsCollection()
            Assert.True(mappings.IsActionAllowed(UltraExplorerBarAction.ClickActiveItem, UltraExplorerBarStates.ActiveItemExists))
            Assert.False(mappings.IsActionAllowed(UltraExplorerBarAction.ClickActiveItem, UltraExplorerBarStates.ActiveItemExists Or UltraExplorerBarStates.InEditMode))
            Assert.False(mappings.IsActionAllowed(UltraExplorerBarAction.ClickActiveItem, CType(0, UltraExplorerBarStates)))

            ' Through the control: Down moves to the next item, Space clicks it.
            Dim bar As UltraExplorerBar = NewBar("A")
            Dim clicked As UltraExplorerBarItem = Nothing
            AddHandler bar.ItemClick, Sub(s, e) clicked = e.Item
            Using form As Form = ShowOnForm(bar)
                bar.ActiveItem = bar.Groups(0).Items(0)
                SendKey(bar, Keys.Down)
                Assert.Same(bar.Groups(0).Items(1), bar.ActiveItem)
                SendKey(bar, Keys.Space)
                Assert.Same(bar.Groups(0).Items(1), clicked)
            End Using
        End Sub

        <Fact>
        Public Sub ListbarStyle_PageUp_ActivatesTheFirstVisibleItemOfTheGroup()
            Dim bar As UltraExplorerBar = NewBar("A")
            bar.Style = UltraExplorerBarStyle.Listbar
            Using form As Form = ShowOnForm(bar)
                bar.ActiveItem = bar.Groups(0).Items(1)
                SendKey(bar, Keys.PageUp)
                Assert.Same(bar.Groups(0).Items(0), bar.ActiveItem)
            End Using
        End Sub

        <Fact>
        Public Sub PerformAction_AnAllowedActionCarriedOut_ReturnsTrue()
            Dim bar As UltraExplorerBar = NewBar("A")
            Using form As Form = ShowOnForm(bar)
                bar.ActiveItem = bar.Groups(0).Items(0)
                Assert.True(bar.PerformAction(UltraExplorerBarAction.ActivateNextGroupOrItem))
                Assert.Same(bar.Groups(0).Items(1), bar.ActiveItem)
            End Using
        End Sub

        <Fact>
        Public Sub Mnemonic_ClicksOnlyTheFirstMatchingItemAndReportsTheKeyHandled()
            Dim bar As New UltraExplorerBar()
            Dim group As UltraExplorerBarGroup = bar.Groups.Add("A", "A")
            group.Items.Add("open", "&Open")
            group.Items.Add("other", "&Other")
            Dim clicked As New List(Of String)()
            AddHandler bar.ItemClick, Sub(s, e) clicked.Add(e.Item.Key)
            Using form As Form = ShowOnForm(bar)
                Dim mnemonic As MethodInfo = GetType(Control).GetMethod("ProcessMnemonic", BindingFlags.Instance Or BindingFlags.NonPublic)
                Assert.True(CBool(mnemonic.Invoke(bar, New Object() {"o"c})))
                Assert.Equal(New String() {"open"}, clicked.ToArray())
                Assert.Same(group.Items("open"), bar.ActiveItem)
            End Using
        End Sub

        <Fact>
        Public Sub Settings_ResolveFromItemToGroupToControl()
            Dim bar As UltraExplorerBar = NewBar("A")
            Dim group As UltraExplorerBarGroup = bar.Groups(0)
            Dim item As UltraExplorerBarItem = group.Items(0)
            ' With nothing set, the control's style decides.
            Assert.Equal(ItemStyle.Button, item.SettingsResolved.Style)
            bar.Style = UltraExplorerBarStyle.Toolbox
            Assert.Equal(ItemStyle.StateButton, item.SettingsResolved.Style)
            bar.ItemSettings.Style = ItemStyle.Standard
            Assert.Equal(ItemStyle.Standard, item.SettingsResolved.Style)
            group.ItemSettings.Style = ItemStyle.Label
            Assert.Equal(ItemStyle.Label, item.SettingsResolved.Style)
            ' A label is not dragged unless a setting says so.
            Assert.Equal(ItemDragStyle.None, item.SettingsResolved.AllowDragMove)
            item.Settings.AllowDragMove = ItemDragStyle.WithinGroup
            Assert.Equal(ItemDragStyle.WithinGroup, item.SettingsResolved.AllowDragMove)
            item.Settings.Style = ItemStyle.StateButton
            Assert.Equal(ItemStyle.StateButton, item.SettingsResolved.Style)
        End Sub

    End Class

End Namespace
