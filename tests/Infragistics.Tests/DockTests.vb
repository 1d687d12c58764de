' Tests of the control suite's dock family (Infragistics): the dock manager (docking and grouping, pin and unpin, floating,
' saving and loading the layout) and the context menu manager, through the family's own code.
Imports System.IO
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinDock.Menus

Namespace InfragisticsTests

    Public Class DockTests

        Private Shared Function NewHost(ByRef manager As UltraDockManager) As Form
            Dim form As New Form()
            form.ClientSize = New Size(600, 400)
            form.Controls.Add(New TextBox() With {.Name = "Client", .Multiline = True, .Dock = DockStyle.Fill})
            manager = New UltraDockManager()
            manager.HostControl = form
            Return form
        End Function

        Private Shared Function Named(ByVal name As String) As Control
            Return New ListBox() With {.Name = name, .Text = name}
        End Function

        <Fact>
        Public Sub ExampleForm_DocksFloatsAndUnpinsPanes_AndItsMenuDrivesTheManager()
            Using form As Form = InfragisticsExample.DockExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim manager As UltraDockManager = CType(CType(form.Tag, Object())(0), UltraDockManager)
                Dim solution As DockableControlPane = manager.PaneFromControl(form.Controls.Find("Solution", True)(0))
                Dim output As DockableControlPane = manager.PaneFromControl(form.Controls.Find("Output", True)(0))
                Dim properties As DockableControlPane = Nothing
                For Each pane As DockableControlPane In manager.ControlPanes
                    If pane.Control.Name = "Properties" Then properties = pane
                Next

                ' Docked on the left in a tab group, unpinned on the bottom edge, floating in its own window.
                Assert.Equal(DockedLocation.DockedLeft, solution.DockAreaPane.DockedLocation)
                Assert.Equal(ChildPaneStyle.TabGroup, solution.Parent.ChildPaneStyle)
                Assert.True(solution.Control.Visible)
                Assert.False(output.Pinned)
                Assert.Equal(DockedState.Floating, properties.DockedState)
                Assert.True(properties.Control.FindForm().Visible)
                Assert.NotSame(form, properties.Control.FindForm())

                ' The client area's context menu is the context menu manager's; its items drive the dock manager.
                Dim menu As ContextMenu = form.Controls("ClientArea").ContextMenu
                Assert.IsType(Of UltraContextMenuManager.UltraContextMenu)(menu)
                menu.MenuItems(0).PerformClick()
                Application.DoEvents()
                Assert.True(output.Pinned)
                Assert.True(output.Control.Visible)
                ' The pane's window sits in its new docking area's window, not in Mono's hidden holder.
                Dim window As Control = output.Control.Parent
                Dim getParent As Reflection.MethodInfo = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI").GetMethod("GetParent", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
                Assert.Equal(window.Parent.Handle, CType(getParent.Invoke(Nothing, New Object() {window.Handle, False}), IntPtr))
            End Using
        End Sub

        ''' <summary>The element of a pane's tab, in whichever control under parent shows it (host).</summary>
        Private Shared Function FindTab(ByVal parent As Control, ByVal pane As DockablePaneBase, ByRef host As Control) As Infragistics.Win.UIElement
            Return FindElement(parent, GetType(Infragistics.Win.UltraWinTabs.TabItemUIElement), pane, host)
        End Function

        ''' <summary>The element of the type for a pane, in whichever control under parent shows it (host).</summary>
        Private Shared Function FindElement(ByVal parent As Control, ByVal type As Type, ByVal pane As DockablePaneBase, ByRef host As Control) As Infragistics.Win.UIElement
            For Each c As Control In parent.Controls
                Dim owner As Infragistics.Win.IUltraControlElement = TryCast(c, Infragistics.Win.IUltraControlElement)
                If owner IsNot Nothing AndAlso owner.MainUIElement IsNot Nothing Then
                    host = c
                    Dim found As Infragistics.Win.UIElement = owner.MainUIElement.GetDescendant(type, pane)
                    If found IsNot Nothing Then Return found
                End If
                Dim inner As Infragistics.Win.UIElement = FindElement(c, type, pane, host)
                If inner IsNot Nothing Then Return inner
            Next
            Return Nothing
        End Function

        <Fact>
        Public Sub ExampleForm_MouseOverAndClickOnTheDockTabs_SelectsAGroupsPane_AndSlidesTheUnpinnedPaneOut()
            Using form As Form = InfragisticsExample.DockExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim manager As UltraDockManager = CType(CType(form.Tag, Object())(0), UltraDockManager)
                Dim classes As DockableControlPane = manager.PaneFromControl(form.Controls.Find("Classes", True)(0))
                Dim output As DockableControlPane = manager.PaneFromControl(form.Controls.Find("Output", True)(0))
                Dim host As Control = Nothing

                ' The mouse enters the group's Classes tab, then clicks it: the program lives and the tab's pane shows
                ' in the group's area in place of the Solution pane.
                Dim tab As Infragistics.Win.UIElement = FindTab(form, classes, host)
                Dim x As Integer = tab.Rect.X + tab.Rect.Width \ 2, y As Integer = tab.Rect.Y + tab.Rect.Height \ 2
                MiscControlsTests.SendMouse(host, "OnMouseMove", x, y)
                MiscControlsTests.SendMouse(host, "OnMouseDown", x, y)
                MiscControlsTests.SendMouse(host, "OnMouseUp", x, y)
                Application.DoEvents()
                Dim area As Control = classes.Control.Parent.Parent
                Assert.True(classes.Control.Parent.Bounds.IntersectsWith(area.ClientRectangle))
                Assert.False(form.Controls.Find("Solution", True)(0).Parent.Bounds.IntersectsWith(area.ClientRectangle))

                ' The mouse over the unpinned Output tab slides its pane out.
                tab = FindTab(form, output, host)
                MiscControlsTests.SendMouse(host, "OnMouseMove", tab.Rect.X + 4, tab.Rect.Y + 4)
                Application.DoEvents()
                Assert.Same(output, manager.FlyoutPane)
                Assert.True(output.Control.Visible)
            End Using
        End Sub

        ''' <summary>The pane dragged by its caption with the mouse to a point of the screen.</summary>
        Private Shared Sub DragCaption(ByVal parent As Control, ByVal pane As DockablePaneBase, ByVal target As Point)
            Dim host As Control = Nothing
            Dim caption As Infragistics.Win.UIElement = FindElement(parent, GetType(PaneCaptionUIElement), pane, host)
            Dim at As New Point(caption.Rect.X + caption.Rect.Width \ 3, caption.Rect.Y + caption.Rect.Height \ 2)
            Cursor.Position = host.PointToScreen(at)
            MiscControlsTests.SendMouse(host, "OnMouseDown", at.X, at.Y)
            For Each p As Point In New Point() {Point.Add(Cursor.Position, New Size(20, 20)), target}
                Cursor.Position = p
                Dim client As Point = host.PointToClient(p)
                MiscControlsTests.SendMouse(host, "OnMouseMove", client.X, client.Y)
            Next
            Dim last As Point = host.PointToClient(target)
            MiscControlsTests.SendMouse(host, "OnMouseUp", last.X, last.Y)
            Application.DoEvents()
        End Sub

        <Fact>
        Public Sub ExampleForm_SolutionDraggedOutOfTheDock_FloatsWhereDropped_AndDraggedOnLandsThere()
            Using form As Form = InfragisticsExample.DockExample.BuildForm()
                ' At the screen's corner, so that the drop points lie outside it wherever other forms stand.
                form.StartPosition = FormStartPosition.Manual
                form.Location = Point.Empty
                form.Show()
                Application.DoEvents()
                Dim manager As UltraDockManager = CType(CType(form.Tag, Object())(0), UltraDockManager)
                Dim solution As DockableControlPane = manager.PaneFromControl(form.Controls.Find("Solution", True)(0))

                DragCaption(form, solution, New Point(560, 700))
                Assert.Equal(DockedState.Floating, solution.DockedState)
                Dim window As Form = solution.Control.FindForm()
                Assert.True(window.Bounds.Contains(560, 700))

                DragCaption(window, solution, New Point(300, 600))
                Assert.True(solution.Control.FindForm().Bounds.Contains(300, 600))
            End Using
        End Sub

        <Fact>
        Public Sub DockControls_TabGroupHoldsThePanesAndShowsTheSelectedOne()
            Dim manager As UltraDockManager = Nothing
            Using form As Form = NewHost(manager)
                Dim a As Control = Named("A"), b As Control = Named("B")
                Dim area As DockAreaPane = manager.DockControls(New Control() {a, b}, DockedLocation.DockedRight, ChildPaneStyle.TabGroup)
                form.Show()
                Application.DoEvents()

                Dim group As DockableGroupPane = manager.PaneFromControl(a).Parent
                Assert.Equal(ChildPaneStyle.TabGroup, group.ChildPaneStyle)
                Assert.Equal(2, group.Panes.Count)
                Assert.Same(group, manager.PaneFromControl(b).Parent)
                Assert.Same(area, manager.PaneFromControl(b).DockAreaPane)
                ' The docking area stands on the host's right edge; only the selected tab's control shows there.
                Assert.Equal(DockStyle.Right, a.Parent.Parent.Dock)
                Assert.True(a.Parent.Bounds.IntersectsWith(a.Parent.Parent.ClientRectangle))
                Assert.False(b.Parent.Bounds.IntersectsWith(b.Parent.Parent.ClientRectangle))
                manager.PaneFromControl(b).Activate()
                Application.DoEvents()
                Assert.True(b.Parent.Bounds.IntersectsWith(b.Parent.Parent.ClientRectangle))
            End Using
        End Sub

        <Fact>
        Public Sub SplitGroup_SharesTheAreaBetweenItsPanes()
            Dim manager As UltraDockManager = Nothing
            Using form As Form = NewHost(manager)
                Dim a As Control = Named("A"), b As Control = Named("B")
                Dim area As DockAreaPane = manager.DockControls(New Control() {a, b}, DockedLocation.DockedLeft, ChildPaneStyle.HorizontalSplit)
                area.Size = New Size(150, 300)
                form.Show()
                Application.DoEvents()
                ' Stacked one above the other, each with the area's width less the splitter bar.
                Assert.True(b.Parent.Top >= a.Parent.Bottom)
                Assert.Equal(a.Parent.Width, b.Parent.Width)
                Assert.True(a.Parent.Height > 0 AndAlso b.Parent.Height > 0)
            End Using
        End Sub

        <Fact>
        Public Sub UnpinAndPin_MoveThePaneToTheEdgesTabAreaAndBack()
            Dim manager As UltraDockManager = Nothing
            Using form As Form = NewHost(manager)
                Dim a As Control = Named("A")
                manager.DockControls(New Control() {a}, DockedLocation.DockedBottom, ChildPaneStyle.HorizontalSplit)
                form.Show()
                Application.DoEvents()
                Dim pane As DockableControlPane = manager.PaneFromControl(a)
                Dim dockingArea As Control = a.Parent.Parent

                pane.Unpin()
                Application.DoEvents()
                Assert.False(pane.Pinned)
                Assert.False(dockingArea.Visible)
                Dim bottomTabs As Control = form.Controls("_UnpinnedTabAreaBottom")
                Assert.True(bottomTabs.Visible AndAlso bottomTabs.Height > 0)

                pane.Pin()
                Application.DoEvents()
                Assert.True(pane.Pinned)
                Assert.True(dockingArea.Visible)
                Assert.Same(dockingArea, a.Parent.Parent)
            End Using
        End Sub

        <Fact>
        Public Sub ToggleDockState_FloatsThePaneInItsOwnWindowAndDocksItBack()
            Dim manager As UltraDockManager = Nothing
            Using form As Form = NewHost(manager)
                Dim a As Control = Named("A")
                manager.DockControls(New Control() {a}, DockedLocation.DockedTop, ChildPaneStyle.HorizontalSplit)
                form.Show()
                Application.DoEvents()
                Dim pane As DockableControlPane = manager.PaneFromControl(a)

                pane.ToggleDockState()
                Application.DoEvents()
                Assert.Equal(DockedState.Floating, pane.DockedState)
                Assert.NotSame(form, a.FindForm())
                ' A floating pane has no edge to be pinned to.
                Assert.Throws(Of NotSupportedException)(Sub() pane.Unpin())

                pane.ToggleDockState()
                Application.DoEvents()
                Assert.Equal(DockedState.Docked, pane.DockedState)
                Assert.Equal(DockedLocation.DockedTop, pane.DockAreaPane.DockedLocation)
                Assert.Same(form, a.FindForm())
            End Using
        End Sub

        <Fact>
        Public Sub SaveAndLoadLayout_RestoresWhereEachPaneWas()
            Dim manager As UltraDockManager = Nothing
            Using form As Form = NewHost(manager)
                Dim a As Control = Named("A"), b As Control = Named("B")
                manager.DockControls(New Control() {a}, DockedLocation.DockedLeft, ChildPaneStyle.HorizontalSplit)
                manager.DockControls(New Control() {b}, DockedLocation.DockedRight, ChildPaneStyle.HorizontalSplit)
                form.Show()
                Application.DoEvents()
                Dim stream As New MemoryStream()
                manager.SaveAsBinary(stream)

                manager.PaneFromControl(a).Unpin()
                manager.PaneFromControl(b).ToggleDockState()
                Application.DoEvents()

                stream.Position = 0
                manager.LoadFromBinary(stream)
                Application.DoEvents()
                Dim paneA As DockableControlPane = manager.PaneFromControl(a)
                Dim paneB As DockableControlPane = manager.PaneFromControl(b)
                Assert.True(paneA.Pinned)
                Assert.Equal(DockedLocation.DockedLeft, paneA.DockAreaPane.DockedLocation)
                Assert.Equal(DockedState.Docked, paneB.DockedState)
                Assert.Equal(DockedLocation.DockedRight, paneB.DockAreaPane.DockedLocation)
                Assert.Same(form, b.FindForm())
            End Using
        End Sub

        <Fact>
        Public Sub ContextMenuPopup_OwnerDrawsTheItemsUnlessTheStyleIsCustom()
            Dim manager As New UltraContextMenuManager()
            Dim menu As UltraContextMenuManager.UltraContextMenu = manager.ContextMenu
            Dim item As New UltraMenuItem("Item", New UltraMenuItem() {New UltraMenuItem("Sub item")})
            menu.MenuItems.Add(item)
            Dim onPopup As Reflection.MethodInfo = GetType(Menu).Assembly.GetType("System.Windows.Forms.ContextMenu").GetMethod("OnPopup", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)

            manager.Style = MenuStyle.OfficeXP
            onPopup.Invoke(menu, New Object() {EventArgs.Empty})
            Assert.True(item.OwnerDraw)
            Assert.True(item.MenuItems(0).OwnerDraw)

            manager.Style = MenuStyle.Custom
            onPopup.Invoke(menu, New Object() {EventArgs.Empty})
            Assert.False(item.OwnerDraw)
            Assert.False(item.MenuItems(0).OwnerDraw)
        End Sub

        <Fact>
        Public Sub SaveAsXml_OverALongerLayoutFile_WritesOnlyTheNewLayout()
            Dim file As String = Path.GetTempFileName()
            Try
                Dim manager As UltraDockManager = Nothing
                Using form As Form = NewHost(manager)
                    manager.DockControls(New Control() {Named("A"), Named("B"), Named("C")}, DockedLocation.DockedLeft, ChildPaneStyle.TabGroup)
                    manager.DockControls(New Control() {Named("D"), Named("E")}, DockedLocation.DockedRight, ChildPaneStyle.HorizontalSplit)
                    manager.SaveAsXML(file)
                End Using
                Dim longer As Long = New FileInfo(file).Length

                Using form As Form = NewHost(manager)
                    Dim a As Control = Named("A")
                    manager.DockControls(New Control() {a}, DockedLocation.DockedTop, ChildPaneStyle.HorizontalSplit)
                    ' The shorter layout replaces the file; no tail of the longer one is left to spoil the XML.
                    manager.SaveAsXML(file)
                    Assert.True(New FileInfo(file).Length < longer)

                    manager.PaneFromControl(a).ToggleDockState()
                    manager.LoadFromXML(file)
                    Assert.Equal(DockedLocation.DockedTop, manager.PaneFromControl(a).DockAreaPane.DockedLocation)
                End Using
            Finally
                IO.File.Delete(file)
            End Try
        End Sub

        <Fact>
        Public Sub RepositionToPane_IntoAnotherDockArea_MovesThePaneThere()
            Dim manager As UltraDockManager = Nothing
            Using form As Form = NewHost(manager)
                Dim a As Control = Named("A"), b As Control = Named("B"), c As Control = Named("C")
                manager.DockControls(New Control() {a, b}, DockedLocation.DockedLeft, ChildPaneStyle.HorizontalSplit)
                Dim right As DockAreaPane = manager.DockControls(New Control() {c}, DockedLocation.DockedRight, ChildPaneStyle.HorizontalSplit)
                form.Show()
                Application.DoEvents()

                ' A dock area has no parent group; moving into it as the same group is done, not refused.
                Dim pane As DockableControlPane = manager.PaneFromControl(b)
                pane.RepositionToPane(right, PanePosition.SameGroup)
                Application.DoEvents()
                Assert.Same(right, pane.DockAreaPane)
                Assert.Equal(DockedLocation.DockedRight, pane.DockAreaPane.DockedLocation)
            End Using
        End Sub

        <Fact>
        Public Sub Dock_AnAreaOfThreePanesToAnotherSide_KeepsTheirOrder()
            Dim manager As UltraDockManager = Nothing
            Using form As Form = NewHost(manager)
                Dim a As Control = Named("A"), b As Control = Named("B"), c As Control = Named("C")
                Dim left As DockAreaPane = manager.DockControls(New Control() {a, b, c}, DockedLocation.DockedLeft, ChildPaneStyle.HorizontalSplit)
                form.Show()
                Application.DoEvents()

                ' The new area starts empty; the panes go in from last to first, each at the front.
                Dim area As DockAreaPane = left.Dock(DockedSide.Right)
                Application.DoEvents()
                Assert.Equal(DockedLocation.DockedRight, area.DockedLocation)
                Assert.Equal(3, area.Panes.Count)
                Assert.Same(manager.PaneFromControl(a), area.Panes(0))
                Assert.Same(manager.PaneFromControl(b), area.Panes(1))
                Assert.Same(manager.PaneFromControl(c), area.Panes(2))
            End Using
        End Sub

        <Fact>
        Public Sub FlyoutSize_SetWhileThePaneIsFlownOut_IsKept()
            Dim manager As UltraDockManager = Nothing
            Using form As Form = NewHost(manager)
                Dim a As Control = Named("A")
                manager.DockControls(New Control() {a}, DockedLocation.DockedLeft, ChildPaneStyle.HorizontalSplit)
                form.Show()
                Application.DoEvents()
                Dim pane As DockableControlPane = manager.PaneFromControl(a)
                pane.Unpin()
                pane.Flyout(False, False)
                Application.DoEvents()
                Assert.Same(pane, manager.FlyoutPane)

                ' The flyout control is the pane's size plus the splitter bar; the pane keeps the size it was given.
                pane.FlyoutSize = New Size(250, 250)
                Application.DoEvents()
                Assert.Equal(250, pane.FlyoutSize.Width)
                pane.FlyoutSize = New Size(180, 250)
                Application.DoEvents()
                Assert.Equal(180, pane.FlyoutSize.Width)
            End Using
        End Sub

        <Fact>
        Public Sub ContextMenu_OwnedByTheManager_PopsUpAfterAPropertyChange()
            Dim manager As New UltraContextMenuManager()
            Dim menu As New UltraContextMenuManager.UltraContextMenu()
            menu.Owner = manager
            Dim item As New UltraMenuItem("Item")
            menu.MenuItems.Add(item)
            Dim onPopup As Reflection.MethodInfo = GetType(Menu).Assembly.GetType("System.Windows.Forms.ContextMenu").GetMethod("OnPopup", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)

            ' The manager has no menu of its own; the menu that pops up is the one measured again.
            manager.ImageSize = New Size(24, 24)
            onPopup.Invoke(menu, New Object() {EventArgs.Empty})
            Assert.True(item.OwnerDraw)
        End Sub

    End Class

End Namespace
