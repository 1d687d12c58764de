' Tests of the control suite's core and Misc controls (Infragistics): one short test a job, then the rules they rest on.
Imports System.Reflection
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.Misc

Namespace InfragisticsTests

    Public Class MiscControlsTests

        ''' <summary>Feeds a mouse event to a control the way Windows Forms does (through its protected On* method).</summary>
        Friend Shared Sub SendMouse(ByVal control As Control, ByVal method As String, ByVal x As Integer, ByVal y As Integer)
            Dim m As MethodInfo = GetType(Control).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Type() {GetType(MouseEventArgs)}, Nothing)
            m.Invoke(control, New Object() {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
        End Sub

        Private Shared Function ShowOnForm(ByVal ParamArray controls As Control()) As Form
            Dim form As New Form()
            form.ClientSize = New Size(400, 300)
            form.Controls.AddRange(controls)
            form.Show()
            Application.DoEvents()
            Return form
        End Function

        <Fact>
        Public Sub ExampleForm_ShowsTheMiscControls()
            Using form As Form = InfragisticsExample.Program.BuildForm()
                form.Show()
                Application.DoEvents()
                Assert.True(form.Visible)
                Dim types As New List(Of Type)()
                For Each c As Control In form.Controls
                    types.Add(c.GetType())
                Next
                Assert.Contains(GetType(UltraButton), types)
                Assert.Contains(GetType(UltraDropDownButton), types)
                Assert.Contains(GetType(UltraExpandableGroupBox), types)
                Assert.Contains(GetType(CommonControls.AnimationControl), types)
            End Using
        End Sub

        <Fact>
        Public Sub UltraButton_MouseDownAndUpInside_Clicks()
            Dim button As New UltraButton()
            button.Bounds = New Rectangle(10, 10, 100, 30)
            Dim clicks As Integer = 0
            AddHandler button.Click, Sub(s, e) clicks += 1
            Using form As Form = ShowOnForm(button)
                SendMouse(button, "OnMouseDown", 50, 15)
                SendMouse(button, "OnMouseUp", 50, 15)
                Assert.Equal(1, clicks)
                ' Released outside the button: no click.
                SendMouse(button, "OnMouseDown", 50, 15)
                SendMouse(button, "OnMouseUp", 300, 200)
                Assert.Equal(1, clicks)
            End Using
        End Sub

        <Fact>
        Public Sub UltraButton_PressedAppearanceWinsWhilePressed_AlignmentDefaultsToCenter()
            Dim button As New UltraButton()
            button.Bounds = New Rectangle(10, 10, 100, 30)
            button.Appearance.BackColor = Color.Red
            button.PressedAppearance.BackColor = Color.Blue
            Using form As Form = ShowOnForm(button)
                Dim data As New AppearanceData()
                Dim flags As AppearancePropFlags = AppearancePropFlags.BackColor Or AppearancePropFlags.TextHAlign
                button.ResolveAppearance(data, flags)
                Assert.Equal(Color.Red, data.BackColor)
                Assert.Equal(HAlign.Center, data.TextHAlign)
                Assert.Equal(CType(0, AppearancePropFlags), flags)

                SendMouse(button, "OnMouseDown", 50, 15)
                data = New AppearanceData()
                flags = AppearancePropFlags.BackColor
                button.ResolveAppearance(data, flags)
                Assert.Equal(Color.Blue, data.BackColor)
                SendMouse(button, "OnMouseUp", 50, 15)
            End Using
        End Sub

        <Fact>
        Public Sub UltraExpandableGroupBox_CollapseAndExpand_ChangesHeightAndRaisesEvents()
            Dim box As New UltraExpandableGroupBox()
            box.Bounds = New Rectangle(0, 0, 200, 150)
            Dim changed As Integer = 0
            AddHandler box.ExpandedStateChanged, Sub(s, e) changed += 1
            Using form As Form = ShowOnForm(box)
                box.Expanded = False
                Assert.False(box.Expanded)
                Assert.True(box.Height < 150)
                box.Expanded = True
                Assert.True(box.Expanded)
                Assert.Equal(150, box.Height)
                Assert.Equal(2, changed)
            End Using
        End Sub

        <Fact>
        Public Sub UltraExpandableGroupBox_CancelledChanging_KeepsState()
            Dim box As New UltraExpandableGroupBox()
            box.Bounds = New Rectangle(0, 0, 200, 150)
            AddHandler box.ExpandedStateChanging, Sub(s, e) e.Cancel = True
            Using form As Form = ShowOnForm(box)
                box.Expanded = False
                Assert.True(box.Expanded)
                Assert.Equal(150, box.Height)
            End Using
        End Sub

        <Fact>
        Public Sub UltraFlowLayoutManager_WrapsControlsIntoRows()
            Dim panel As New Panel()
            panel.Bounds = New Rectangle(0, 0, 200, 200)
            Using form As Form = ShowOnForm(panel)
                Dim flow As New UltraFlowLayoutManager()
                flow.Alignment = FlowLayoutAlignment.Near
                flow.ContainerControl = panel
                Dim buttons As New List(Of UltraButton)()
                For i As Integer = 0 To 3
                    Dim b As New UltraButton()
                    b.Size = New Size(80, 20)
                    buttons.Add(b)
                    panel.Controls.Add(b)
                Next
                ' 5 + 80 + 5 + 80 + 5 fits in 200; a third button wraps to the next row.
                Assert.Equal(New Point(5, 5), buttons(0).Location)
                Assert.Equal(New Point(90, 5), buttons(1).Location)
                Assert.Equal(New Point(5, 30), buttons(2).Location)
                Assert.Equal(New Point(90, 30), buttons(3).Location)
            End Using
        End Sub

        <Fact>
        Public Sub UltraGridBagLayoutManager_PlacesControlsInTheirCells()
            Dim panel As New Panel()
            panel.Bounds = New Rectangle(0, 0, 200, 100)
            Using form As Form = ShowOnForm(panel)
                Dim gridBag As New UltraGridBagLayoutManager()
                gridBag.ContainerControl = panel
                Dim a As New UltraLabel() With {.Size = New Size(60, 20)}
                Dim b As New UltraLabel() With {.Size = New Size(40, 20)}
                Dim c As New UltraLabel() With {.Size = New Size(50, 20)}
                panel.Controls.AddRange(New Control() {a, b, c})
                gridBag.SetGridBagConstraint(a, New GridBagConstraint(0, 0))
                gridBag.SetGridBagConstraint(b, New GridBagConstraint(1, 0))
                Dim wide As New GridBagConstraint(0, 1, 2, 1)
                wide.Fill = FillType.Horizontal
                gridBag.SetGridBagConstraint(c, wide)
                gridBag.PerformLayout(True)
                Assert.Equal(New Rectangle(0, 0, 60, 20), a.Bounds)
                Assert.Equal(New Rectangle(60, 0, 40, 20), b.Bounds)
                ' Spans both columns and fills them.
                Assert.Equal(New Rectangle(0, 20, 100, 20), c.Bounds)
                Assert.Same(wide, gridBag.GetGridBagConstraint(c))
            End Using
        End Sub

        <Fact>
        Public Sub UltraDropDownButton_DropDown_ShowsItsPopupAndClosesUp()
            Dim list As New ListBox() With {.Size = New Size(100, 60)}
            Dim popup As New UltraPopupControlContainer()
            popup.PopupControl = list
            Dim button As New UltraDropDownButton()
            button.Bounds = New Rectangle(10, 10, 120, 30)
            button.PopupItem = popup
            Dim closed As Integer = 0
            AddHandler button.ClosedUp, Sub(s, e) closed += 1
            Using form As Form = ShowOnForm(button)
                button.DropDown()
                Assert.True(button.IsDroppedDown)
                Assert.True(popup.IsDisplayed)
                button.CloseUp()
                Assert.False(popup.IsDisplayed)
                Assert.Equal(1, closed)
            End Using
        End Sub

#Region "Settings the controls check"

        <Fact>
        Public Sub UltraButton_NegativeImageSize_IsRejected_AndAValidOneTakenAfterwards()
            Dim button As New UltraButton()
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() button.ImageSize = New Size(-1, 16))
            Assert.Equal(Size.Empty, button.ImageSize)
            button.ImageSize = New Size(16, 16)
            Assert.Equal(New Size(16, 16), button.ImageSize)
        End Sub

        <Fact>
        Public Sub UltraDropDownButton_OnlyDownIsAnInputKey_NotKeysSharingItsBits()
            Dim button As New UltraDropDownButton()
            Dim isInputKey As MethodInfo = GetType(UltraDropDownButton).GetMethod("IsInputKey", BindingFlags.Instance Or BindingFlags.NonPublic)
            Assert.True(CBool(isInputKey.Invoke(button, New Object() {Keys.Down})))
            Assert.True(CBool(isInputKey.Invoke(button, New Object() {Keys.Down Or Keys.Alt})))
            For Each key As Keys In New Keys() {Keys.Delete, Keys.Insert, Keys.F9, Keys.F10}
                Assert.False(CBool(isInputKey.Invoke(button, New Object() {key})), key.ToString())
            Next
        End Sub

        <Fact>
        Public Sub UltraGroupBox_HeaderImageGivenAsAnImageListIndex_LaysOut()
            Dim box As New UltraGroupBox()
            box.Text = "Caption"
            box.Bounds = New Rectangle(0, 0, 200, 150)
            box.HeaderAppearance.Image = 0
            Using form As Form = ShowOnForm(box)
                box.UIElement.DirtyChildElements()
                box.UIElement.VerifyChildElements()
                Assert.True(box.UIElement.ChildElements.Count > 0)
            End Using
        End Sub

        <Fact>
        Public Sub UltraExpandableGroupBox_ViewStyleSetDuringInit_ResizesTheCollapsedBoxAtEndInit()
            Dim direct As New UltraExpandableGroupBox()
            Dim initialized As New UltraExpandableGroupBox()
            For Each box As UltraExpandableGroupBox In New UltraExpandableGroupBox() {direct, initialized}
                box.Text = "Caption"
                box.Bounds = New Rectangle(0, 0, 200, 150)
            Next
            Using form As Form = ShowOnForm(direct, initialized)
                direct.Expanded = False
                initialized.Expanded = False
                Dim before As Integer = initialized.Height
                direct.ViewStyle = GroupBoxViewStyle.Office2003
                CType(initialized, System.ComponentModel.ISupportInitialize).BeginInit()
                initialized.ViewStyle = GroupBoxViewStyle.Office2003
                CType(initialized, System.ComponentModel.ISupportInitialize).EndInit()
                Assert.NotEqual(before, direct.Height)
                Assert.Equal(direct.Height, initialized.Height)
            End Using
        End Sub

#End Region

    End Class

End Namespace
