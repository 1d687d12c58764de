' Tests of the control suite's toolbars family (Infragistics): the example's form with a tool clicked, then the rules the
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

        ''' <summary>A combo box tool with the items 1 "One" and 2 "Two", on a toolbar of a manager on the form.</summary>
        Private Shared Function NewComboOnToolbar(ByVal form As Form) As ComboBoxTool
            Dim manager As UltraToolbarsManager = NewManagerOnForm(form)
            Dim combo As New ComboBoxTool("Numbers")
            combo.ValueList.ValueListItems.Add(1, "One")
            combo.ValueList.ValueListItems.Add(2, "Two")
            manager.Tools.Add(combo)
            Dim toolbar As New UltraToolbar("Standard")
            manager.Toolbars.Add(toolbar)
            toolbar.Tools.AddTool("Numbers")
            Return combo
        End Function

        <Fact>
        Public Sub ComboBoxTool_WhenValueSetToAnotherItem_ShowsThatItemsText()
            Using form As New Form()
                Dim combo As ComboBoxTool = NewComboOnToolbar(form)
                combo.Value = 1
                combo.Value = 2
                Assert.Equal("Two", combo.Text)
                Assert.Equal(1, combo.SelectedIndex)
            End Using
        End Sub

        <Fact>
        Public Sub ComboBoxTool_WhenTextNotInListIsSet_KeepsItAsValue()
            Using form As New Form()
                Dim combo As ComboBoxTool = NewComboOnToolbar(form)
                combo.DropDownStyle = DropDownStyle.Default
                combo.Text = "Three"
                Assert.Equal("Three", combo.Value)
                combo.Text = "Two"
                Assert.Equal(2, combo.Value)
            End Using
        End Sub

        <Fact>
        Public Sub TextBoxTool_Reset_PutsCharacterCasingBackToNormal()
            Using form As New Form()
                Dim manager As UltraToolbarsManager = NewManagerOnForm(form)
                Dim name As New TextBoxTool("Name")
                manager.Tools.Add(name)
                name.CharacterCasing = CharacterCasing.Upper
                name.Reset()
                Assert.Equal(CharacterCasing.Normal, name.CharacterCasing)
            End Using
        End Sub

        <Fact>
        Public Sub TaskPaneToolbar_HomeToolSetBeforeTheToolbarJoinsAManager_IsKept()
            Dim pane As New UltraTaskPaneToolbar("Tasks")
            Dim home As New TaskPaneTool("Home")
            pane.HomeTaskPaneTool = home
            Assert.Same(home, pane.HomeTaskPaneTool)
        End Sub

        ''' <summary>Clicks the middle of an element, through its control's mouse handlers.</summary>
        Private Shared Sub ClickElement(ByVal element As UIElement)
            Dim x As Integer = element.Rect.X + element.Rect.Width \ 2
            Dim y As Integer = element.Rect.Y + element.Rect.Height \ 2
            MiscControlsTests.SendMouse(element.Control, "OnMouseDown", x, y)
            MiscControlsTests.SendMouse(element.Control, "OnMouseUp", x, y)
        End Sub

        ''' <summary>A member the suite keeps Friend.</summary>
        Private Shared Function GetFriend(ByVal target As Object, ByVal name As String) As Object
            Return target.GetType().GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(target, Nothing)
        End Function

        <Fact>
        Public Sub ExampleForm_ClickingFile_ShowsItsMenuOnTheScreen_AndOpenClicks()
            Using form As Form = InfragisticsExample.ToolbarsExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim manager As UltraToolbarsManager = InfragisticsExample.ToolbarsExample.FindManager(form)
                Dim file As PopupMenuTool = DirectCast(manager.Toolbars("MainMenu").Tools("File"), PopupMenuTool)
                ClickElement(manager.Toolbars("MainMenu").UIElement.GetDescendant(GetType(PopupToolUIElement)))
                Application.DoEvents()
                Assert.True(file.IsOpen)

                ' The menu is a window of its own over the form: the screen there shows what it draws.
                Dim popup As Control = DirectCast(GetFriend(GetFriend(file, "MenuAgent"), "PopupControl"), Control)
                Assert.True(popup.IsHandleCreated)
                Dim bounds As Rectangle = popup.Bounds
                Using drawn As New Bitmap(bounds.Width, bounds.Height), shown As New Bitmap(bounds.Width, bounds.Height)
                    popup.DrawToBitmap(drawn, New Rectangle(Point.Empty, bounds.Size))
                    Using g As Graphics = Graphics.FromImage(shown)
                        g.CopyFromScreen(bounds.Location, Point.Empty, bounds.Size)
                    End Using
                    Dim same As Integer = 0
                    For x As Integer = 0 To bounds.Width - 1 Step 3
                        For y As Integer = 0 To bounds.Height - 1 Step 3
                            If drawn.GetPixel(x, y) = shown.GetPixel(x, y) Then same += 1
                        Next
                    Next
                    Assert.True(same > 0.9 * ((bounds.Width + 2) \ 3) * ((bounds.Height + 2) \ 3), "the menu is not on the screen")
                End Using

                ' Its second item is Open.
                Dim area As UIElement = DirectCast(GetFriend(popup, "UIElement"), UIElement).GetDescendant(GetType(PopupMenuItemAreaUIElement))
                ClickElement(area.ChildElements(1))
                Application.DoEvents()
                Assert.Equal("Clicked: Open", form.Controls("status").Text)
                Assert.False(file.IsOpen)
            End Using
        End Sub

        Private Declare Function XSetInputFocus Lib "libX11" (ByVal display As IntPtr, ByVal window As IntPtr, ByVal revertTo As Integer, ByVal time As IntPtr) As Integer
        Private Declare Function XFlush Lib "libX11" (ByVal display As IntPtr) As Integer

        ''' <summary>Gives the form's window the X input focus, as a window manager does (xdotool windowfocus).</summary>
        Friend Shared Sub Focus(ByVal form As Form)
            Dim display As IntPtr = CType(Type.GetType("System.Windows.Forms.XplatUIX11, System.Windows.Forms").GetField("DisplayHandle", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing), IntPtr)
            XSetInputFocus(display, form.Handle, 2, IntPtr.Zero)
            XFlush(display)
            Application.DoEvents()
        End Sub

        <Fact>
        Public Sub ExampleForm_Focused_FileOpens_EscapeClosesIt_ThenOpenClicks()
            Using form As Form = InfragisticsExample.ToolbarsExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Focus(form)
                Assert.Same(form, Form.ActiveForm)
                Dim manager As UltraToolbarsManager = InfragisticsExample.ToolbarsExample.FindManager(form)
                Dim file As PopupMenuTool = DirectCast(manager.Toolbars("MainMenu").Tools("File"), PopupMenuTool)
                Dim fileElement As UIElement = manager.Toolbars("MainMenu").UIElement.GetDescendant(GetType(PopupToolUIElement))
                Dim escape As Message = Message.Create(form.Handle, &H100, New IntPtr(Keys.Escape), IntPtr.Zero)
                MiscControlsTests.SendMouse(fileElement.Control, "OnMouseMove", fileElement.Rect.X + 4, fileElement.Rect.Y + 4)
                ClickElement(fileElement)
                Assert.True(file.IsOpen)
                ' The key as the application's message loop hands it to the manager's filter.
                Assert.True(DirectCast(manager, IMessageFilter).PreFilterMessage(escape))
                Assert.False(file.IsOpen)

                ClickElement(fileElement)
                Assert.True(file.IsOpen)
                Dim popup As Control = DirectCast(GetFriend(GetFriend(file, "MenuAgent"), "PopupControl"), Control)
                Dim area As UIElement = DirectCast(GetFriend(popup, "UIElement"), UIElement).GetDescendant(GetType(PopupMenuItemAreaUIElement))
                ClickElement(area.ChildElements(1))
                Application.DoEvents()
                Assert.Equal("Clicked: Open", form.Controls("status").Text)
                Assert.False(file.IsOpen)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_ZoomsArrow_ShowsItsListBelowTheTool_AClickOn200SetsTheValue_EscapeCloses()
            Using form As Form = InfragisticsExample.ToolbarsExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Focus(form)
                Dim manager As UltraToolbarsManager = InfragisticsExample.ToolbarsExample.FindManager(form)
                Dim zoom As ComboBoxTool = DirectCast(manager.Toolbars("Standard").Tools("Zoom"), ComboBoxTool)
                Dim values As IValueList = zoom.ValueList
                Dim arrow As UIElement = manager.Toolbars("Standard").UIElement.GetDescendant(GetType(EditorWithTextAndDropDownUIElementBase.ComboDropDownButtonUIElement))
                ClickElement(arrow)
                Application.DoEvents()

                ' The list is a window of its own under the tool, its items drawn on the screen.
                Dim list As ListBox = DirectCast(GetFriend(zoom.ValueList, "DropDown"), ListBox)
                Assert.True(values.IsDroppedDown)
                Assert.NotSame(form, list.FindForm())
                Assert.Equal(arrow.Control.RectangleToScreen(arrow.Parent.Rect).Bottom, list.FindForm().Top)
                Dim item As Rectangle = list.RectangleToScreen(list.GetItemRectangle(1))
                Using shown As New Bitmap(item.Width, item.Height)
                    Using g As Graphics = Graphics.FromImage(shown)
                        g.CopyFromScreen(item.Location, Point.Empty, item.Size)
                    End Using
                    Dim dark As Integer = 0
                    For x As Integer = 0 To item.Width - 1
                        For y As Integer = 0 To item.Height - 1
                            If shown.GetPixel(x, y).GetBrightness() < 0.3 Then dark += 1
                        Next
                    Next
                    Assert.True(dark > 10, "the item 200% is not drawn")
                End Using

                Dim center As Rectangle = list.GetItemRectangle(1)
                MiscControlsTests.SendMouse(list, "OnMouseDown", center.X + 5, center.Y + center.Height \ 2)
                MiscControlsTests.SendMouse(list, "OnMouseUp", center.X + 5, center.Y + center.Height \ 2)
                Application.DoEvents()
                Assert.False(values.IsDroppedDown)
                Assert.Equal(200, zoom.Value)

                ClickElement(arrow)
                Assert.True(values.IsDroppedDown)
                list.GetType().GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(list, New Object() {New KeyEventArgs(Keys.Escape)})
                Assert.False(values.IsDroppedDown)
                Assert.False(list.Visible)
                Assert.Equal(200, zoom.Value)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_200PickedInZoomAndTextTypedInFind_StayWhenTabEndsTheirEdit()
            Using form As Form = InfragisticsExample.ToolbarsExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Focus(form)
                Dim manager As UltraToolbarsManager = InfragisticsExample.ToolbarsExample.FindManager(form)
                Dim standard As UIElement = manager.Toolbars("Standard").UIElement
                Dim zoom As ComboBoxTool = DirectCast(manager.Toolbars("Standard").Tools("Zoom"), ComboBoxTool)
                Dim find As TextBoxTool = DirectCast(manager.Toolbars("Standard").Tools("Find"), TextBoxTool)
                ' Tab as the application's message loop hands it to the manager's filter.
                Dim tab As Message = Message.Create(form.Handle, &H100, New IntPtr(Keys.Tab), IntPtr.Zero)

                ClickElement(standard.GetDescendant(GetType(EditorWithTextAndDropDownUIElementBase.ComboDropDownButtonUIElement)))
                Dim list As ListBox = DirectCast(GetFriend(zoom.ValueList, "DropDown"), ListBox)
                Dim item As Rectangle = list.GetItemRectangle(1)
                MiscControlsTests.SendMouse(list, "OnMouseDown", item.X + 5, item.Y + item.Height \ 2)
                MiscControlsTests.SendMouse(list, "OnMouseUp", item.X + 5, item.Y + item.Height \ 2)
                DirectCast(manager, IMessageFilter).PreFilterMessage(tab)
                Application.DoEvents()
                Assert.False(zoom.IsInEditMode)
                Assert.Equal(200, zoom.Value)
                Dim shown As UIElement = DirectCast(GetFriend(zoom, "UIElement"), UIElement).GetDescendant(GetType(EditorWithTextUIElement))
                shown = shown.GetDescendant(GetType(TextUIElement))
                Assert.Equal("200%", DirectCast(shown, TextUIElement).Text)

                ClickElement(DirectCast(GetFriend(find, "UIElement"), UIElement).GetDescendant(GetType(EditorWithTextUIElement)))
                Assert.True(find.IsInEditMode)
                DirectCast(GetFriend(find, "Editor"), EditorWithText).TextBox.Text = "abcdef"
                DirectCast(manager, IMessageFilter).PreFilterMessage(tab)
                Application.DoEvents()
                Assert.False(find.IsInEditMode)
                Assert.Equal("abcdef", find.Text)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_100PickedInZoom_TabPutsFindIntoEdit_WithTheKeyboard()
            Using form As Form = InfragisticsExample.ToolbarsExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Focus(form)
                Dim manager As UltraToolbarsManager = InfragisticsExample.ToolbarsExample.FindManager(form)
                Dim zoom As ComboBoxTool = DirectCast(manager.Toolbars("Standard").Tools("Zoom"), ComboBoxTool)
                Dim find As TextBoxTool = DirectCast(manager.Toolbars("Standard").Tools("Find"), TextBoxTool)
                Dim tab As Message = Message.Create(form.Handle, &H100, New IntPtr(Keys.Tab), IntPtr.Zero)

                ClickElement(manager.Toolbars("Standard").UIElement.GetDescendant(GetType(EditorWithTextAndDropDownUIElementBase.ComboDropDownButtonUIElement)))
                Dim list As ListBox = DirectCast(GetFriend(zoom.ValueList, "DropDown"), ListBox)
                Dim item As Rectangle = list.GetItemRectangle(0)
                MiscControlsTests.SendMouse(list, "OnMouseDown", item.X + 5, item.Y + item.Height \ 2)
                MiscControlsTests.SendMouse(list, "OnMouseUp", item.X + 5, item.Y + item.Height \ 2)
                Assert.True(DirectCast(manager, IMessageFilter).PreFilterMessage(tab))
                Application.DoEvents()
                Assert.Equal(100, zoom.Value)
                Assert.Same(find, manager.ActiveTool)

                ' Find is being edited, its text box has the keyboard: what is typed goes into Find.
                Assert.True(find.IsInEditMode)
                Dim textBox As TextBox = DirectCast(GetFriend(find, "Editor"), EditorWithText).TextBox
                Assert.True(textBox.Focused)
                textBox.SelectedText = "tab"
                Assert.Equal("tab", find.Text)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_StandardToolbar_ShowsAllEightTools_ButtonsWithoutImagesByTheirCaptions()
            Using form As Form = InfragisticsExample.ToolbarsExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim manager As UltraToolbarsManager = InfragisticsExample.ToolbarsExample.FindManager(form)
                Dim standard As UltraToolbar = manager.Toolbars("Standard")
                Dim shown As New List(Of String)()
                For Each element As UIElement In standard.UIElement.ChildElements
                    Dim tool As ToolBase = TryCast(element.PrimaryContext, ToolBase)
                    If tool IsNot Nothing AndAlso element.Rect.Right <= standard.UIElement.Rect.Right Then shown.Add(tool.Key)
                Next
                Assert.Equal(New String() {"New", "Bold", "AlignLeft", "AlignRight", "Zoom", "Find", "Font", "Label"}, shown.ToArray())

                Dim newButton As ButtonToolUIElement = DirectCast(standard.UIElement.GetDescendant(GetType(ButtonToolUIElement)), ButtonToolUIElement)
                Assert.Equal("&New", newButton.Text)
                Assert.Null(newButton.Image)

                ' A tool whose image resolves shows it instead of its caption.
                Dim images As New ImageList()
                images.Images.Add(New Bitmap(16, 16))
                manager.ImageListSmall = images
                standard.Tools("New").SharedProps.AppearancesSmall.AppearanceOnToolbar.Image = 0
                standard.UIElement.DirtyChildElements()
                newButton = DirectCast(standard.UIElement.GetDescendant(GetType(ButtonToolUIElement)), ButtonToolUIElement)
                Assert.NotNull(newButton.Image)
                Assert.Equal(String.Empty, newButton.Text)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_TaskPane_ShowsTheTasksPanelUnderItsHeader()
            Using form As Form = InfragisticsExample.ToolbarsExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim manager As UltraToolbarsManager = InfragisticsExample.ToolbarsExample.FindManager(form)
                Dim taskPane As UIElement = manager.Toolbars("TaskPane").UIElement
                Dim panel As Control = manager.Tools("Tasks").Control
                ' The panel fills the pager, which sits in the right dock area under the header.
                Dim pager As Control = panel.Parent
                Assert.NotNull(pager)
                Assert.Same(taskPane.Control, pager.Parent)
                Assert.Equal(DockedPosition.Right, DirectCast(pager.Parent, UltraToolbarsDockArea).DockedPosition)
                Assert.Equal(taskPane.GetDescendant(GetType(ToolbarUIElement)).Rect.Bottom, pager.Top)
                Assert.True(pager.Visible AndAlso panel.Visible)
                Assert.Equal(pager.ClientSize.Width, panel.Width)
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
        Public Sub TextToolbar_SizeClearedAndTypedAgain_ReachesTheEditorWithoutAnError()
            Using editor As New frmImageEditor()
                editor.ImageEditor.EditMode = UltraImageEditor.ImageEditMode.DrawText
                Dim toolbar As Form = editor.TextToolbar
                Dim errors As Integer = 0
                Using closer As New System.Windows.Forms.Timer() With {.Interval = 50}
                    ' An error box, if one opens, is counted and closed so that the test goes on.
                    AddHandler closer.Tick, Sub(s, e)
                                                For Each f As Form In Application.OpenForms
                                                    If f IsNot editor AndAlso f IsNot toolbar AndAlso f.Visible Then
                                                        errors += 1
                                                        f.Close()
                                                        Return
                                                    End If
                                                Next
                                            End Sub
                    closer.Start()
                    ' Keystroke by keystroke: the size is cleared, then 9 is typed.
                    toolbar.Controls("cboFontSize").Text = ""
                    toolbar.Controls("cboFontSize").Text = "9"
                End Using
                Assert.Equal(0, errors)
                Assert.Equal(9.0F, editor.ImageEditor.DrawingFont.Size)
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

        ''' <summary>Two menu bars, the child's on a form in the parent's MDI client, both managers kept out of the
        ''' merging that MdiChildActivate does: the program links them itself.</summary>
        <Fact>
        Public Sub ActiveMdiChildManager_WhenTheActiveChildIsAssignedAgain_StaysMerged()
            Using parentForm As New Form(), childForm As New Form()
                parentForm.IsMdiContainer = True
                childForm.MdiParent = parentForm
                Dim manager As UltraToolbarsManager = NewManagerOnForm(parentForm)
                manager.MdiMergeable = False
                manager.Tools.Add(New PopupMenuTool("File"))
                Dim menu As New UltraToolbar("Menu")
                menu.IsMainMenuBar = True
                manager.Toolbars.Add(menu)
                menu.Tools.AddTool("File")
                Dim child As UltraToolbarsManager = NewManagerOnForm(childForm)
                child.MdiMergeable = False
                child.Tools.Add(New PopupMenuTool("Window"))
                Dim childMenu As New UltraToolbar("Menu")
                childMenu.IsMainMenuBar = True
                child.Toolbars.Add(childMenu)
                childMenu.Tools.AddTool("Window")
                parentForm.Show()
                childForm.Show()
                Application.DoEvents()

                manager.ActiveMdiChildManager = child
                manager.ActiveMdiChildManager = child

                Assert.Same(manager, child.MdiParentManager)
                Dim keys As New List(Of String)()
                For Each tool As ToolBase In menu.Tools
                    If tool.VisibleResolved Then keys.Add(tool.Key)
                Next
                Assert.Equal(New String() {"File", "Window"}, keys.ToArray())
                parentForm.Hide()
            End Using
        End Sub

        <Fact>
        Public Sub Dispose_OfAManagerOnAForm_RaisesDisposed()
            Using form As New Form()
                Dim manager As UltraToolbarsManager = NewManagerOnForm(form)
                manager.Toolbars.Add(New UltraToolbar("Standard"))
                Dim disposed As Boolean = False
                AddHandler manager.Disposed, Sub(sender, e) disposed = True
                manager.Dispose()
                Assert.True(disposed)
            End Using
        End Sub

        <Fact>
        Public Sub SaveAsXml_OverALongerLayoutFile_LoadsBack()
            Dim path As String = System.IO.Path.GetTempFileName()
            Try
                Using form As New Form()
                    Dim manager As UltraToolbarsManager = NewManagerOnForm(form)
                    For i As Integer = 1 To 20
                        manager.Tools.Add(New ButtonTool("Button" & i))
                    Next
                    manager.SaveAsXml(path, True)
                End Using

                Using form As New Form()
                    Dim manager As UltraToolbarsManager = NewManagerOnForm(form)
                    manager.Tools.Add(New ButtonTool("Open"))
                    manager.SaveAsXml(path, True)
                End Using

                Using form As New Form()
                    Dim manager As UltraToolbarsManager = NewManagerOnForm(form)
                    manager.LoadFromXml(path)
                    Assert.Equal(1, manager.Tools.Count)
                    Assert.Equal("Open", manager.Tools(0).Key)
                End Using
            Finally
                File.Delete(path)
            End Try
        End Sub

        ''' <summary>The property grid as an option set editor sees it: its context, and its editor service.</summary>
        Private Class PropertyGridStandIn
            Implements System.Windows.Forms.Design.IWindowsFormsEditorService, System.ComponentModel.ITypeDescriptorContext

            Public Instance As Object
            Public Dialog As Form
            Public WhileShown As Action(Of Form)

            Public Sub CloseDropDown() Implements System.Windows.Forms.Design.IWindowsFormsEditorService.CloseDropDown
            End Sub
            Public Sub DropDownControl(ByVal control As Control) Implements System.Windows.Forms.Design.IWindowsFormsEditorService.DropDownControl
            End Sub
            Public Function ShowDialog(ByVal dialog As Form) As DialogResult Implements System.Windows.Forms.Design.IWindowsFormsEditorService.ShowDialog
                Me.Dialog = dialog
                If Me.WhileShown IsNot Nothing Then Me.WhileShown(dialog)
                Return DialogResult.Cancel
            End Function
            Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
                Return If(serviceType Is GetType(System.Windows.Forms.Design.IWindowsFormsEditorService), Me, Nothing)
            End Function
            Public ReadOnly Property Container() As System.ComponentModel.IContainer Implements System.ComponentModel.ITypeDescriptorContext.Container
                Get
                    Return Nothing
                End Get
            End Property
            Public ReadOnly Property ContextInstance() As Object Implements System.ComponentModel.ITypeDescriptorContext.Instance
                Get
                    Return Me.Instance
                End Get
            End Property
            Public ReadOnly Property PropertyDescriptor() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ITypeDescriptorContext.PropertyDescriptor
                Get
                    Return Nothing
                End Get
            End Property
            Public Sub OnComponentChanged() Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanged
            End Sub
            Public Function OnComponentChanging() As Boolean Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanging
                Return True
            End Function
        End Class

        <Fact>
        Public Sub OptionSetEditor_ForSeveralSelectedButtons_KeepsTheOptionSet()
            Using form As New Form()
                Dim manager As UltraToolbarsManager = NewManagerOnForm(form)
                manager.OptionSets.Add(False, "Align")
                Dim current As OptionSet = manager.OptionSets("Align")
                Dim editor As New Infragistics.Win.UltraWinToolbars.Design.OptionSetTypeEditor()
                Dim grid As New PropertyGridStandIn()
                ' Two buttons selected at once: the grid's context holds them both.
                grid.Instance = New Object() {New StateButtonTool("Left"), New StateButtonTool("Right")}

                Assert.Same(current, editor.EditValue(grid, grid, current))
            End Using
        End Sub

        <Fact>
        Public Sub OptionSetsEditor_AfterItIsClosed_IsNoLongerHeldByTheSelectedSet()
            Using form As New Form()
                Dim manager As UltraToolbarsManager = NewManagerOnForm(form)
                manager.OptionSets.Add(False, "Align")
                Dim grid As New PropertyGridStandIn()
                grid.Instance = manager
                ' The dialog opens with the set selected and is disposed; the set lives on in the manager.
                Dim dialog As WeakReference = OpenOptionSetsEditor(grid, manager.OptionSets)
                GC.Collect()
                GC.WaitForPendingFinalizers()
                GC.Collect()
                Assert.False(dialog.IsAlive)
                GC.KeepAlive(manager.OptionSets("Align"))
            End Using
        End Sub

        <Fact>
        Public Sub OptionSetsEditor_WhenTheSelectedSetIsRenamed_SortsItUnderItsNewKey()
            Using form As New Form()
                Dim manager As UltraToolbarsManager = NewManagerOnForm(form)
                manager.OptionSets.Add(False, "Align")
                manager.OptionSets.Add(False, "Bold")
                Dim grid As New PropertyGridStandIn()
                grid.Instance = manager
                Dim listed As String = Nothing
                grid.WhileShown = Sub(dialog)
                                      manager.OptionSets("Align").Key = "Weight"
                                      Dim list As ListBox = dialog.Controls.Find("liOptionSets", True).OfType(Of ListBox)().Single()
                                      listed = String.Join(",", list.Items.Cast(Of Object)().Select(Function(entry) entry.ToString()))
                                  End Sub
                OpenOptionSetsEditor(grid, manager.OptionSets)
                Assert.Equal("Bold,Weight", listed)
            End Using
        End Sub

        ''' <summary>Shows and closes the option sets editor in a frame of its own, so no local keeps its dialog.</summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Private Shared Function OpenOptionSetsEditor(ByVal grid As PropertyGridStandIn, ByVal optionSets As OptionSetsCollection) As WeakReference
            Dim editor As New Infragistics.Win.UltraWinToolbars.Design.OptionSetsCollectionTypeEditor()
            editor.EditValue(grid, grid, optionSets)
            Dim dialog As New WeakReference(grid.Dialog)
            grid.Dialog = Nothing
            Return dialog
        End Function

    End Class

End Namespace
