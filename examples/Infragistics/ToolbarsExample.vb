' Example of the control suite's toolbars family (Infragistics): an UltraToolbarsManager on a form with a main menu (a popup
' menu tool), a toolbar of buttons, state buttons in an option set, a combo box, a text box, a list, a font list and
' a label, and a task pane toolbar with task pane tools; then a tool is clicked through its element, and the image
' editor form is opened with its text tool and Bold pressed in its text toolbar.
' Run: xvfb-run -a mono bin/Debug/net48/Infragistics.Example.exe Toolbars [--close]
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars

Namespace InfragisticsExample

    Public Module ToolbarsExample

        Public Function BuildForm() As Form
            Dim form As New Form()
            form.Text = "Infragistics toolbars family"
            form.ClientSize = New Size(720, 460)

            Dim status As New Label()
            status.Name = "status"
            status.Dock = DockStyle.Bottom
            status.Height = 22
            status.Text = "No tool clicked yet"
            form.Controls.Add(status)

            Dim manager As New UltraToolbarsManager()
            manager.DockWithinContainer = form

            ' The manager's tools: each is the root of the instances the toolbars and menus show.
            Dim fileMenu As New PopupMenuTool("File")
            fileMenu.SharedProps.Caption = "&File"
            Dim newTool As New ButtonTool("New")
            newTool.SharedProps.Caption = "&New"
            Dim openTool As New ButtonTool("Open")
            openTool.SharedProps.Caption = "&Open"
            Dim bold As New StateButtonTool("Bold")
            bold.SharedProps.Caption = "Bold"
            Dim alignLeft As New StateButtonTool("AlignLeft")
            alignLeft.SharedProps.Caption = "Left"
            Dim alignRight As New StateButtonTool("AlignRight")
            alignRight.SharedProps.Caption = "Right"
            Dim zoom As New ComboBoxTool("Zoom")
            zoom.SharedProps.Caption = "Zoom"
            zoom.ValueList.ValueListItems.Add(100, "100%")
            zoom.ValueList.ValueListItems.Add(200, "200%")
            Dim find As New TextBoxTool("Find")
            find.SharedProps.Caption = "Find"
            Dim recent As New ListTool("Recent")
            recent.SharedProps.Caption = "Recent"
            recent.ListToolItems.Add("a", "report.txt")
            recent.ListToolItems.Add("b", "notes.txt")
            Dim font As New FontListTool("Font")
            font.SharedProps.Caption = "Font"
            Dim label As New LabelTool("Label")
            label.SharedProps.Caption = "Ready"
            Dim tasks As New TaskPaneTool("Tasks")
            tasks.SharedProps.Caption = "Tasks"
            Dim taskPanel As New Panel()
            taskPanel.Size = New Size(160, 120)
            taskPanel.BackColor = SystemColors.Window
            tasks.Control = taskPanel

            manager.Tools.AddRange(New ToolBase() {fileMenu, newTool, openTool, bold, alignLeft, alignRight, zoom, find, recent, font, label, tasks})

            ' Left and Right belong to one option set: checking one unchecks the other.
            manager.OptionSets.Add(False, "Align")
            manager.OptionSets("Align").Tools.Add(alignLeft)
            manager.OptionSets("Align").Tools.Add(alignRight)

            ' The File menu holds instances of New, Open and the Recent list.
            fileMenu.Tools.AddTool("New")
            fileMenu.Tools.AddTool("Open")
            fileMenu.Tools.AddTool("Recent")

            Dim menuBar As New UltraToolbar("MainMenu")
            menuBar.Text = "Menu"
            menuBar.IsMainMenuBar = True
            menuBar.DockedPosition = DockedPosition.Top
            Dim standard As New UltraToolbar("Standard")
            standard.Text = "Standard"
            standard.DockedPosition = DockedPosition.Top
            standard.DockedRow = 1
            Dim taskPane As New UltraTaskPaneToolbar("TaskPane")
            taskPane.Text = "Task pane"
            taskPane.DockedPosition = DockedPosition.Right
            manager.Toolbars.AddRange(New UltraToolbar() {menuBar, standard, taskPane})

            menuBar.Tools.AddTool("File")
            For Each key As String In New String() {"New", "Bold", "AlignLeft", "AlignRight", "Zoom", "Find", "Font", "Label"}
                standard.Tools.AddTool(key)
            Next
            taskPane.Tools.AddTool("Tasks")

            AddHandler manager.ToolClick, Sub(sender As Object, e As ToolClickEventArgs)
                                              status.Text = "Clicked: " & e.Tool.Key
                                              Console.WriteLine(status.Text)
                                          End Sub
            ' Once shown, the New button is clicked as the user would.
            AddHandler form.Shown, Sub(sender As Object, e As EventArgs)
                                       ' Let the dock areas lay out their toolbars first.
                                       Application.DoEvents()
                                       ClickNewButton(form)
                                       OpenTextTool(form)
                                   End Sub
            Return form
        End Function

        ''' <summary>The manager put on the form by BuildForm.</summary>
        Public Function FindManager(ByVal form As Form) As UltraToolbarsManager
            Return UltraToolbarsManager.FromForm(form)
        End Function

        ''' <summary>Clicks the New button of the Standard toolbar through its element, as a mouse click would.</summary>
        Public Sub ClickNewButton(ByVal form As Form)
            Dim manager As UltraToolbarsManager = FindManager(form)
            Dim element As ButtonToolUIElement = FindButton(manager.Toolbars("Standard").UIElement, "New")
            If element IsNot Nothing Then element.PerformClick()
        End Sub

        ''' <summary>Opens the image editor with its text tool and presses Bold in its text toolbar.</summary>
        Public Sub OpenTextTool(ByVal owner As Form)
            Dim editor As New frmImageEditor()
            ' Beside the form, its text toolbar under it: over the form they would take the toolbars' clicks.
            editor.StartPosition = FormStartPosition.Manual
            editor.Location = New Point(owner.Right, owner.Top)
            editor.Show(owner)
            editor.TextToolbar.Location = New Point(editor.Left, editor.Bottom)
            editor.ImageEditor.EditMode = UltraImageEditor.ImageEditMode.DrawText
            DirectCast(editor.TextToolbar.Controls("cmdBold"), Button).PerformClick()
            Dim font As Font = editor.ImageEditor.DrawingFont
            Console.WriteLine("Text tool font: " & font.Name & " " & font.Size & " " & font.Style.ToString())
        End Sub

        Private Function FindButton(ByVal element As UIElement, ByVal key As String) As ButtonToolUIElement
            If element Is Nothing Then Return Nothing
            Dim button As ButtonToolUIElement = TryCast(element, ButtonToolUIElement)
            If button IsNot Nothing AndAlso button.Tool.Key = key Then Return button
            For Each child As UIElement In element.ChildElements
                Dim found As ButtonToolUIElement = FindButton(child, key)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

    End Module

End Namespace
