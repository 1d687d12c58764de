' Tests of the control suite's tree family (Infragistics): the tree, scroll bar, progress bar, pager and print document, one
' short test a control, then the rules they rest on.
Imports System.Drawing.Printing
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinScrollBar
Imports Infragistics.Win.UltraWinProgressBar
Imports Infragistics.Win.Pager
Imports Infragistics.Win.Printing

Namespace InfragisticsTests

    Public Class TreeTests

        Private Shared Function ShowOnForm(ByVal ParamArray controls As Control()) As Form
            Dim form As New Form()
            form.ClientSize = New Size(400, 300)
            form.Controls.AddRange(controls)
            form.Show()
            Application.DoEvents()
            Return form
        End Function

        <Fact>
        Public Sub ExampleForm_ShowsTheFamilysControlsAndPrints()
            Using form As Form = InfragisticsExample.TreeExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim types As New List(Of Type)()
                For Each c As Control In form.Controls
                    types.Add(c.GetType())
                Next
                Assert.Contains(GetType(UltraScrollBar), types)
                Assert.Contains(GetType(UltraProgressBar), types)
                Assert.Contains(GetType(UltraPagerContentControl), types)
                Assert.Contains(GetType(UltraPrintPreviewControl), types)
                Assert.Contains(GetType(UltraPrintPreviewThumbnail), types)
                Assert.StartsWith("Printed 3 pages", form.Controls("PrintStatus").Text)
                ' The tree shows its root nodes, the first expanded into its three files.
                Dim tree As Infragistics.Win.UltraWinTree.UltraTree = CType(form.Controls("Tree"), Infragistics.Win.UltraWinTree.UltraTree)
                Assert.Equal(2, tree.Nodes.Count)
                Assert.True(tree.Nodes(0).Expanded)
                Assert.Equal(3, tree.Nodes(0).Nodes.Count)
                Assert.Equal("Budget.xls", tree.SelectedNodes(0).Text)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_ClickOnASignExpandsItsNode_ClickOnANodeSelectsIt_AndCellsShowTheirValues()
            Using form As Form = InfragisticsExample.TreeExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim tree As Infragistics.Win.UltraWinTree.UltraTree = CType(form.Controls("Tree"), Infragistics.Win.UltraWinTree.UltraTree)
                Dim pictures As Infragistics.Win.UltraWinTree.UltraTreeNode = tree.Nodes(1)
                Dim notes As Infragistics.Win.UltraWinTree.UltraTreeNode = tree.Nodes(0).Nodes(2)
                Dim sign As UIElement = tree.UIElement.GetDescendant(GetType(Infragistics.Win.UltraWinTree.ExpansionIndicatorUIElement), pictures)
                MiscControlsTests.SendMouse(tree, "OnMouseDown", sign.Rect.X + 4, sign.Rect.Y + 4)
                MiscControlsTests.SendMouse(tree, "OnMouseUp", sign.Rect.X + 4, sign.Rect.Y + 4)
                Assert.True(pictures.Expanded)

                Dim area As UIElement = tree.UIElement.GetDescendant(GetType(Infragistics.Win.UltraWinTree.NodeSelectableAreaUIElement), notes)
                MiscControlsTests.SendMouse(tree, "OnMouseDown", area.Rect.X + 4, area.Rect.Y + 4)
                MiscControlsTests.SendMouse(tree, "OnMouseUp", area.Rect.X + 4, area.Rect.Y + 4)
                Assert.Same(notes, tree.ActiveNode)
                Assert.Equal(1, tree.SelectedNodes.Count)
                Assert.Same(notes, tree.SelectedNodes(0))

                ' The node's cells are the family's cell elements, their editors showing the cells' values.
                Dim size As Infragistics.Win.UltraWinTree.UltraTreeNodeColumn = tree.ColumnSettings.ColumnSets("Files").Columns("Size")
                Dim cell As UIElement = area.GetDescendant(GetType(Infragistics.Win.UltraWinTree.UltraTreeNodeCellUIElement), New Object() {notes, size})
                Dim editorElement As EmbeddableUIElementBase = CType(cell.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
                Assert.Equal("27 KB", editorElement.Owner.GetValue(editorElement.OwnerContext))
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_ClickOnACell_SelectsItsNode_AndTheCellKeepsShowingItsValue()
            Using form As Form = InfragisticsExample.TreeExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim tree As Infragistics.Win.UltraWinTree.UltraTree = CType(form.Controls("Tree"), Infragistics.Win.UltraWinTree.UltraTree)
                Dim notes As Infragistics.Win.UltraWinTree.UltraTreeNode = tree.Nodes(0).Nodes(2)
                Dim size As Infragistics.Win.UltraWinTree.UltraTreeNodeColumn = tree.ColumnSettings.ColumnSets("Files").Columns("Size")
                Dim cell As UIElement = tree.UIElement.GetDescendant(GetType(Infragistics.Win.UltraWinTree.UltraTreeNodeCellUIElement), New Object() {notes, size})
                Dim x As Integer = cell.Rect.X + cell.Rect.Width \ 2
                Dim y As Integer = cell.Rect.Y + cell.Rect.Height \ 2
                MiscControlsTests.SendMouse(tree, "OnMouseDown", x, y)
                MiscControlsTests.SendMouse(tree, "OnMouseUp", x, y)
                Assert.Same(notes, tree.ActiveNode)
                Assert.Same(notes, tree.SelectedNodes(0))
                ' The cell's editor shows the value instead of entering an edit mode that shows nothing.
                Dim editorElement As EmbeddableUIElementBase = CType(cell.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
                Assert.False(editorElement.IsInEditMode)
                Assert.Equal("27 KB", editorElement.Owner.GetValue(editorElement.OwnerContext))
            End Using
        End Sub

        ''' <summary>Counts a tree event's raisings and cancels the first ones asked (by the event's name).</summary>
        Private Class TreeEventRecorder
            Public Count As Integer
            Public CancelFirst As Integer

            Public Sub Handle(ByVal sender As Object, ByVal e As EventArgs)
                Me.Count += 1
                Dim cancelable As System.ComponentModel.CancelEventArgs = TryCast(e, System.ComponentModel.CancelEventArgs)
                If cancelable IsNot Nothing AndAlso Me.Count <= Me.CancelFirst Then cancelable.Cancel = True
            End Sub

            Public Shared Function Hook(ByVal tree As Object, ByVal eventName As String, Optional ByVal cancelFirst As Integer = 0) As TreeEventRecorder
                Dim recorder As New TreeEventRecorder()
                recorder.CancelFirst = cancelFirst
                Dim info As Reflection.EventInfo = tree.GetType().GetEvent(eventName)
                info.AddEventHandler(tree, [Delegate].CreateDelegate(info.EventHandlerType, recorder, GetType(TreeEventRecorder).GetMethod("Handle")))
                Return recorder
            End Function
        End Class

        <Fact>
        Public Sub UltraTree_Expansion_CanBeCancelledAndShowsTheChildNodes()
            Dim tree As New Infragistics.Win.UltraWinTree.UltraTree()
            Dim root As Object = tree.Nodes.Add("root", "Root")
            Dim child As Object = root.Nodes.Add("child", "Child")
            Dim other As Object = tree.Nodes.Add("other", "Other")
            Using form As Form = ShowOnForm(CType(tree, Control))
                Dim before As TreeEventRecorder = TreeEventRecorder.Hook(tree, "BeforeExpand", 1)
                Dim after As TreeEventRecorder = TreeEventRecorder.Hook(tree, "AfterExpand")
                ' BeforeExpand refuses the first expansion; the second goes through and AfterExpand follows.
                root.Expanded = True
                Assert.False(CBool(root.Expanded))
                Assert.Same(other, root.NextVisibleNode)
                root.Expanded = True
                Assert.True(CBool(root.Expanded))
                Assert.Equal(2, before.Count)
                Assert.Equal(1, after.Count)
                Assert.Same(child, root.NextVisibleNode)
                Assert.Same(other, child.NextVisibleNode)
                ' Collapsing the parent of the active node makes the parent active.
                tree.ActiveNode = child
                root.Expanded = False
                Assert.Same(root, tree.ActiveNode)
            End Using
        End Sub

        <Fact>
        Public Sub UltraTree_Selection_ExtendsAndCanBeCancelled()
            Dim tree As New Infragistics.Win.UltraWinTree.UltraTree()
            Dim first As Object = tree.Nodes.Add("first", "First")
            Dim second As Object = tree.Nodes.Add("second", "Second")
            Using form As Form = ShowOnForm(CType(tree, Control))
                Dim before As TreeEventRecorder = TreeEventRecorder.Hook(tree, "BeforeSelect")
                Dim after As TreeEventRecorder = TreeEventRecorder.Hook(tree, "AfterSelect")
                first.Selected = True
                second.Selected = True
                Assert.Equal(2, CInt(tree.SelectedNodes.Count))
                Assert.Equal(2, after.Count)
                ' A cancelled BeforeSelect leaves the selection as it was.
                before.CancelFirst = before.Count + 1
                first.Selected = False
                Assert.True(CBool(first.Selected))
                Assert.Equal(2, CInt(tree.SelectedNodes.Count))
                Assert.Equal(2, after.Count)
            End Using
        End Sub

        <Fact>
        Public Sub UltraScrollBar_ClickOnArrowAndTrack_StepsTheValue()
            Dim bar As New UltraScrollBar()
            bar.Orientation = Orientation.Horizontal
            bar.Bounds = New Rectangle(0, 0, 200, 17)
            bar.SmallChange = 3
            bar.LargeChange = 20
            Using form As Form = ShowOnForm(bar)
                ' The right arrow steps by SmallChange; the track right of the thumb pages by LargeChange.
                MiscControlsTests.SendMouse(bar, "OnMouseDown", 195, 8)
                MiscControlsTests.SendMouse(bar, "OnMouseUp", 195, 8)
                Assert.Equal(3, bar.Value)
                MiscControlsTests.SendMouse(bar, "OnMouseDown", 150, 8)
                MiscControlsTests.SendMouse(bar, "OnMouseUp", 150, 8)
                Assert.Equal(23, bar.Value)
            End Using
        End Sub

        <Fact>
        Public Sub UltraScrollBar_Orientation_TurnsTheBarAndIsReported()
            Dim bar As New UltraScrollBar()
            bar.Bounds = New Rectangle(0, 0, 80, 17)
            Dim changes As New List(Of Infragistics.Shared.PropChangeInfo)()
            AddHandler bar.PropertyChanged, Sub(s, e) changes.Add(e.ChangeInfo)
            bar.Orientation = Orientation.Vertical
            Assert.Equal(New Size(17, 80), bar.Size)
            Assert.Contains(changes, Function(c) c.FindPropId(ScrollBarPropertyIds.Orientation) IsNot Nothing)
        End Sub

        <Fact>
        Public Sub UltraScrollBar_EndAndHomeKeys_GoToTheEndsAndEndTheScrollWhenReleased()
            Dim bar As New UltraScrollBar()
            bar.Bounds = New Rectangle(0, 0, 200, 17)
            Using form As Form = ShowOnForm(bar)
                Dim ends As New List(Of Integer)()
                AddHandler bar.Scroll, Sub(s, e)
                                           If e.Type = ScrollEventType.EndScroll Then ends.Add(e.NewValue)
                                       End Sub
                For Each key As Keys In New Keys() {Keys.End, Keys.Home}
                    GridTests.SendKey(bar, key)
                    GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(bar, New Object() {New KeyEventArgs(key)})
                Next
                Assert.Equal(New Integer() {bar.Maximum + 1 - bar.LargeChange, bar.Minimum}, ends.ToArray())
            End Using
        End Sub

        <Fact>
        Public Sub TreeOverride_WithOnlyTheImageBackgroundOrTheLabelEditAppearanceSet_IsPersisted()
            Dim imageBackground As New Infragistics.Win.UltraWinTree.Override()
            imageBackground.Reset()
            imageBackground.DrawImageBackground = DefaultableBoolean.True
            Assert.True(imageBackground.ShouldSerialize())
            Dim labelEdit As New Infragistics.Win.UltraWinTree.Override()
            labelEdit.Reset()
            labelEdit.LabelEditAppearance.BackColor = Color.Yellow
            Assert.True(labelEdit.ShouldSerialize())
        End Sub

        <Fact>
        Public Sub ScrollBarInfo_Steps_StayWithinTheLastPage()
            Dim bar As New UltraScrollBar()
            bar.Minimum = 10
            bar.Maximum = 100
            bar.SmallChange = 7
            bar.LargeChange = 30
            bar.PerformAction(ScrollBarAction.LargeIncrement, False, False)
            Assert.Equal(40, bar.Value)
            ' The value never passes Maximum + 1 - LargeChange, the start of the last page.
            bar.PerformAction(ScrollBarAction.Last, False, False)
            Assert.Equal(71, bar.Value)
            bar.PerformAction(ScrollBarAction.SmallIncrement, False, False)
            Assert.Equal(71, bar.Value)
            bar.PerformAction(ScrollBarAction.First, False, False)
            Assert.Equal(10, bar.Value)
            bar.PerformAction(ScrollBarAction.SmallDecrement, False, False)
            Assert.Equal(10, bar.Value)
        End Sub

        <Fact>
        Public Sub ScrollBarInfo_ThumbLength_IsThePageShareOfTheTrack()
            Dim bar As New UltraScrollBar()
            bar.Bounds = New Rectangle(0, 0, 240, 17)
            bar.Minimum = 0
            bar.Maximum = 100
            bar.LargeChange = 10
            bar.Value = 45
            Using form As Form = ShowOnForm(bar)
                bar.UIElement.VerifyChildElements(True)
                Dim track As UIElement = bar.UIElement.GetDescendant(GetType(ScrollTrackUIElement))
                Dim thumb As UIElement = bar.UIElement.GetDescendant(GetType(ScrollThumbUIElement))
                ' 10 of the 101 values fill the track; value 45 of the 91 thumb positions sets its offset.
                Dim length As Integer = track.RectInsideBorders.Width
                Assert.Equal(CInt(Fix(length * 10.0 / 101.0 + 0.5)), thumb.Rect.Width)
                Assert.Equal(track.RectInsideBorders.Left + CInt(Fix(45.0 / 91.0 * (length - thumb.Rect.Width) + 0.5)), thumb.Rect.Left)
            End Using
        End Sub

        <Fact>
        Public Sub UltraProgressBar_Value_ShowsFormattedText()
            Dim progress As New UltraProgressBar()
            progress.Bounds = New Rectangle(0, 0, 200, 20)
            progress.Minimum = 20
            progress.Maximum = 70
            progress.Value = 45
            progress.Text = "[Completed] of [Range]: [Percent]%"
            Using form As Form = ShowOnForm(progress)
                Assert.Equal("25 of 50: 50%", UltraProgressBar.FormatText(CType(progress, IProgressBarInfo), Nothing))
                ' The fill covers the completed half of the bar.
                Dim element As ProgressBarControlUIElement = progress.UIElement
                Assert.Equal(element.RectInsideBorders.Width \ 2, element.GetFillRect().Width)
            End Using
        End Sub

        <Fact>
        Public Sub ProgressBar_PercentTokens_TruncateAndHideWithTheLabel()
            Dim progress As New UltraProgressBar()
            progress.Minimum = 0
            progress.Maximum = 3
            progress.Value = 2
            progress.Text = "[Percent]+[RemainingPercent] [Value]/[Maximum]"
            Assert.Equal("66+33 2/3", UltraProgressBar.FormatText(CType(progress, IProgressBarInfo), Nothing))
            progress.TextVisible = False
            Assert.Equal(String.Empty, UltraProgressBar.FormatText(CType(progress, IProgressBarInfo), Nothing))
        End Sub

        <Fact>
        Public Sub PagerInfo_Position_ScrollsTheControlAndStopsAtItsEnd()
            Dim pager As New UltraPagerContentControl()
            pager.Bounds = New Rectangle(0, 0, 100, 30)
            Dim strip As New Panel()
            strip.Size = New Size(250, 30)
            pager.Controls.Add(strip)
            Using form As Form = ShowOnForm(pager)
                Dim info As New PagerInfo()
                info.Orientation = Orientation.Horizontal
                info.ContentControl = pager
                info.Position = 60
                Assert.Equal(-60, strip.Left)
                info.Position = 1000
                Assert.Equal(pager.MaxScrollPosition, info.Position)
                Assert.Equal(-info.Position, strip.Left)
            End Using
        End Sub

        <Fact>
        Public Sub PrintPreview_Zoom_StaysWithinEachControlsLimits()
            Dim preview As New UltraPrintPreviewControl()
            preview.Bounds = New Rectangle(0, 0, 200, 150)
            preview.Document = New UltraPrintDocument()
            preview.AutoGeneratePreview = False
            Dim thumbnail As New UltraPrintPreviewThumbnail()
            thumbnail.PreviewControl = preview
            Using form As Form = ShowOnForm(preview, thumbnail)
                preview.Settings.Zoom = 100
                Assert.Equal(75.0, preview.Settings.Zoom)
                preview.Settings.Zoom = 0.001
                Assert.Equal(0.05, preview.Settings.Zoom)
                ' The thumbnail keeps its own, smaller limits and flows its pages by default.
                thumbnail.Settings.Zoom = 1
                Assert.Equal(0.75, thumbnail.Settings.Zoom)
                Assert.Equal(ZoomMode.AutoFlow, thumbnail.Settings.ZoomMode)
                Assert.Equal(preview.PageCount, thumbnail.PageCount)
            End Using
        End Sub

        <Fact>
        Public Sub UltraPrintDocument_Pages_PutBodyBetweenHeaderAndFooter()
            Dim document As New UltraPrintDocument()
            document.Header.Height = 40
            document.Footer.Height = 30
            document.Header.TextLeft = "Header"
            Dim printed As New List(Of PagePrintedEventArgs)()
            Dim bodyPages As Integer = 0
            AddHandler document.PagePrinted, Sub(s, e) printed.Add(e)
            AddHandler document.PrintPage, Sub(s, e)
                                                bodyPages += 1
                                                e.HasMorePages = bodyPages < 2
                                            End Sub
            InfragisticsExample.TreeExample.PrintToImages(document, New Size(850, 1100), 10)
            Assert.Equal(2, printed.Count)
            Dim page As PagePrintedEventArgs = printed(1)
            Assert.Equal(40, page.HeaderRect.Height)
            Assert.Equal(30, page.FooterRect.Height)
            Assert.Equal(page.HeaderRect.Bottom, page.PageBodyRect.Top)
            Assert.Equal(page.FooterRect.Top, page.PageBodyRect.Bottom)
        End Sub

        <Fact>
        Public Sub UltraPrintDocument_CancelledPage_EndsThePrintJob()
            Dim document As New UltraPrintDocument()
            Dim bodyPages As Integer = 0
            AddHandler document.PagePrinting, Sub(s, e) e.Cancel = document.PageNumber = 2
            AddHandler document.PrintPage, Sub(s, e)
                                                bodyPages += 1
                                                e.HasMorePages = True
                                            End Sub
            Assert.Equal(1, InfragisticsExample.TreeExample.PrintToImages(document, New Size(850, 1100), 10).Count)
            Assert.Equal(1, bodyPages)
        End Sub

        <Fact>
        Public Sub TreeNodeCells_WhenAColumnMovesToTheEnd_KeepEveryCellsSettings()
            Dim tree As New Infragistics.Win.UltraWinTree.UltraTree()
            Dim columnSet As Infragistics.Win.UltraWinTree.UltraTreeColumnSet = tree.ColumnSettings.ColumnSets.Add("Files")
            Dim name As Infragistics.Win.UltraWinTree.UltraTreeNodeColumn = columnSet.Columns.Add("Name")
            Dim size As Infragistics.Win.UltraWinTree.UltraTreeNodeColumn = columnSet.Columns.Add("Size")
            Dim kind As Infragistics.Win.UltraWinTree.UltraTreeNodeColumn = columnSet.Columns.Add("Kind")
            tree.NodeLevelOverrides(0).ColumnSet = columnSet
            Dim node As Infragistics.Win.UltraWinTree.UltraTreeNode = tree.Nodes.Add("Letter.txt", "Letter.txt")
            node.Cells(name).Appearance.BackColor = Color.Red
            node.Cells(size).Appearance.BackColor = Color.Green
            node.Cells(kind).Appearance.BackColor = Color.Blue
            ' Moving the first column to the end puts the later cells before it; each cell keeps its settings.
            columnSet.Columns.Remove(name)
            columnSet.Columns.Add(name)
            Assert.Equal(Color.Red, node.Cells(name).Appearance.BackColor)
            Assert.Equal(Color.Green, node.Cells(size).Appearance.BackColor)
            Assert.Equal(Color.Blue, node.Cells(kind).Appearance.BackColor)
        End Sub

        <Fact>
        Public Sub UltraScrollBar_InitializeWithItsMaximumDragValue_WithoutAPage_KeepsTheRange()
            Dim bar As New UltraScrollBar()
            ' With no page, the last drag position is Maximum itself, and Initialize takes it back to the same range.
            bar.Initialize(0, bar.GetMaximumDragValue(0, 100, 0), 1, 0)
            Assert.Equal(100, bar.Maximum)
            bar.Value = 60
            Assert.Equal(60, bar.Value)
        End Sub

        <Fact>
        Public Sub TreeColumns_RemovingTheNodeTextColumn_ClearsItFromTheColumnSet()
            Dim tree As New Infragistics.Win.UltraWinTree.UltraTree()
            Dim columnSet As Infragistics.Win.UltraWinTree.UltraTreeColumnSet = tree.ColumnSettings.ColumnSets.Add("Files")
            columnSet.Columns.Add("Name")
            Dim size As Infragistics.Win.UltraWinTree.UltraTreeNodeColumn = columnSet.Columns.Add("Size")
            columnSet.NodeTextColumn = size
            columnSet.Columns.Remove(size)
            Assert.Null(columnSet.NodeTextColumn)
        End Sub

    End Class

End Namespace
