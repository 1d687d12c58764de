' Tests of the control suite's toolbars family (003): the example's form with a tool clicked, then the rules the
' family rests on: tool instances sharing their root tool's settings, option sets, MDI merging and saving and
' loading the layout; and a designer dialog that loads its .resx resources.
Imports System.IO
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars

Namespace InfragisticsTests

    Public Class ToolbarsTests

        Private Shared Function NewManagerOnForm(ByVal form As Form) As UltraToolbarsManager
            Dim manager As New UltraToolbarsManager()
            manager.DockWithinContainer = form
            Return manager
        End Function

        <Fact>
        Public Sub ExampleForm_ClickingTheNewButton_RaisesToolClick()
            Using form As Form = InfragisticsExample.ToolbarsExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim manager As UltraToolbarsManager = InfragisticsExample.ToolbarsExample.FindManager(form)
                Assert.NotNull(manager)
                Assert.Equal(3, manager.Toolbars.Count)
                Assert.IsType(Of PopupMenuTool)(manager.Toolbars("MainMenu").Tools("File"))
                Dim status As Control = form.Controls("status")
                InfragisticsExample.ToolbarsExample.ClickNewButton(form)
                Assert.Equal("Clicked: New", status.Text)
            End Using
        End Sub

        <Fact>
        Public Sub ToolInstances_ShareTheRootToolsSettings()
            Using form As New Form()
                Dim manager As UltraToolbarsManager = NewManagerOnForm(form)
                manager.Tools.Add(New ButtonTool("Save"))
                Dim first As New UltraToolbar("First")
                Dim second As New UltraToolbar("Second")
                manager.Toolbars.AddRange(New UltraToolbar() {first, second})
                Dim a As ToolBase = first.Tools.AddTool("Save")
                Dim b As ToolBase = second.Tools.AddTool("Save")

                Assert.NotSame(a, b)
                Assert.Same(manager.Tools("Save").SharedProps, a.SharedProps)
                manager.Tools("Save").SharedProps.Caption = "Store"
                Assert.Equal("Store", b.CaptionResolved)
                Assert.Equal(3, manager.Tools("Save").SharedProps.ToolInstances.Count)

                ' Instance settings stay with their instance.
                a.InstanceProps.Caption = "Only here"
                Assert.Equal("Only here", a.CaptionResolved)
                Assert.Equal("Store", b.CaptionResolved)

                ' A key the manager does not have is refused.
                Assert.Throws(Of ArgumentException)(Function() first.Tools.AddTool("Missing"))
            End Using
        End Sub

        <Fact>
        Public Sub OptionSet_CheckingOneButtonUnchecksTheOthers()
            Using form As New Form()
                Dim manager As UltraToolbarsManager = NewManagerOnForm(form)
                Dim left As New StateButtonTool("Left")
                Dim right As New StateButtonTool("Right")
                manager.Tools.AddRange(New ToolBase() {left, right})
                manager.OptionSets.Add(False, "Align")
                manager.OptionSets("Align").Tools.Add(left)
                manager.OptionSets("Align").Tools.Add(right)

                left.Checked = True
                right.Checked = True
                Assert.False(left.Checked)
                Assert.Same(right, manager.OptionSets("Align").SelectedTool)

                ' AllowAllUp is False: the checked button cannot be unchecked.
                right.Checked = False
                Assert.True(right.Checked)
            End Using
        End Sub

        <Fact>
        Public Sub MdiMerge_TheActiveChildsMenuToolsJoinTheParentsMainMenu()
            Using parent As New Form()
                parent.IsMdiContainer = True
                Dim manager As UltraToolbarsManager = NewManagerOnForm(parent)
                manager.Tools.Add(New PopupMenuTool("File"))
                Dim menu As New UltraToolbar("Menu")
                menu.IsMainMenuBar = True
                manager.Toolbars.Add(menu)
                menu.Tools.AddTool("File")
                parent.Show()

                Dim childForm As New Form()
                childForm.MdiParent = parent
                Dim child As UltraToolbarsManager = NewManagerOnForm(childForm)
                child.Tools.Add(New PopupMenuTool("Window"))
                Dim childMenu As New UltraToolbar("Menu")
                childMenu.IsMainMenuBar = True
                child.Toolbars.Add(childMenu)
                childMenu.Tools.AddTool("Window")
                childForm.Show()
                Application.DoEvents()

                Assert.Same(child, manager.ActiveMdiChildManager)
                Assert.Same(manager, child.MdiParentManager)
                Dim keys As New List(Of String)()
                For Each tool As ToolBase In menu.Tools
                    If tool.VisibleResolved Then keys.Add(tool.Key)
                Next
                Assert.Equal(New String() {"File", "Window"}, keys.ToArray())

                ' Closing the child unmerges: the parent's menu shows only its own tools again.
                childForm.Close()
                Application.DoEvents()
                Assert.Null(manager.ActiveMdiChildManager)
                keys.Clear()
                For Each tool As ToolBase In menu.Tools
                    If tool.VisibleResolved Then keys.Add(tool.Key)
                Next
                Assert.Equal(New String() {"File"}, keys.ToArray())
                parent.Hide()
            End Using
        End Sub

        <Fact>
        Public Sub ImageEditorDialog_LoadsItsDesignerResources()
            ' The dialog's tool images come from its .resx, built by resgen into the assembly.
            Using dialog As New CustomizeDialogImageEditor()
                Assert.False(String.IsNullOrEmpty(dialog.Text))
            End Using
        End Sub

        <Fact>
        Public Sub TextToolbar_BoldAndSizeReachTheImageEditorsDrawingFont()
            Using editor As New frmImageEditor()
                editor.ImageEditor.EditMode = UltraImageEditor.ImageEditMode.DrawText
                Dim toolbar As Form = editor.TextToolbar
                Assert.True(toolbar.Visible)

                DirectCast(toolbar.Controls("cmdBold"), Button).PerformClick()
                Assert.True(editor.ImageEditor.DrawingFont.Bold)
                toolbar.Controls("cboFontSize").Text = "14"
                Assert.Equal(14.0F, editor.ImageEditor.DrawingFont.Size)
                Assert.True(editor.ImageEditor.DrawingFont.Bold)
            End Using
        End Sub

        <Fact>
        Public Sub TextToolbar_StartsFromTheEditorsFont_WithoutCallingBack()
            Using editor As New frmImageEditor()
                editor.ImageEditor.DrawingFont = New Font(FontFamily.GenericSansSerif, 12, FontStyle.Italic)
                Dim changes As Integer = 0
                AddHandler editor.ImageEditor.DrawingFontChanged, Sub(s, e) changes += 1
                editor.ImageEditor.EditMode = UltraImageEditor.ImageEditMode.DrawText
                Assert.Equal(0, changes)

                ' The toolbar keeps the font's style: Bold is added to Italic.
                DirectCast(editor.TextToolbar.Controls("cmdBold"), Button).PerformClick()
                Assert.Equal(1, changes)
                Assert.Equal(FontStyle.Bold Or FontStyle.Italic, editor.ImageEditor.DrawingFont.Style)
                Assert.Equal(12.0F, editor.ImageEditor.DrawingFont.Size)
            End Using
        End Sub

        <Fact>
        Public Sub SaveAndLoad_TheLayoutComesBack()
            Dim path As String = System.IO.Path.GetTempFileName()
            Try
                Using form As New Form()
                    Dim manager As UltraToolbarsManager = NewManagerOnForm(form)
                    Dim bold As New StateButtonTool("Bold")
                    bold.SharedProps.Caption = "Bold"
                    manager.Tools.Add(bold)
                    Dim toolbar As New UltraToolbar("Format")
                    manager.Toolbars.Add(toolbar)
                    toolbar.Tools.AddTool("Bold")
                    bold.Checked = True
                    Dim zoom As New ComboBoxTool("Zoom")
                    zoom.ValueList.ValueListItems.Add(100, "100%")
                    zoom.ValueList.ValueListItems.Add(200, "200%")
                    manager.Tools.Add(zoom)
                    toolbar.Tools.AddTool("Zoom")
                    manager.SaveAsBinary(path, True)
                End Using

                Using form As New Form()
                    Dim manager As UltraToolbarsManager = NewManagerOnForm(form)
                    manager.LoadFromBinary(path)
                    Assert.Equal(1, manager.Toolbars.Count)
                    Dim bold As StateButtonTool = DirectCast(manager.Tools("Bold"), StateButtonTool)
                    Assert.Equal("Bold", bold.SharedProps.Caption)
                    Assert.True(bold.Checked)
                    Assert.Same(bold.SharedProps, manager.Toolbars("Format").Tools("Bold").SharedProps)
                    Dim zoom As ComboBoxTool = DirectCast(manager.Tools("Zoom"), ComboBoxTool)
                    Assert.Equal(2, zoom.ValueList.ValueListItems.Count)
                    Assert.Equal("200%", zoom.ValueList.ValueListItems(1).DisplayText)
                End Using
            Finally
                File.Delete(path)
            End Try
        End Sub

    End Class

End Namespace
