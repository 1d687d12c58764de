' Tests of the control suite's grid family (Infragistics): the grid, the drop down and the combo, one short test a control,
' then the rules they rest on: binding rows and columns from a data source, sorting, filtering, value lists; then
' the example's grid as a user meets it: its elements, clicks, typing, sorting, drop downs and a saved layout.
Imports System.Data
Imports System.IO
Imports System.Runtime.Serialization
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

Namespace InfragisticsTests

    Public Class GridTests

        Private Shared Function BoundGrid(ByVal form As Form) As UltraGrid
            Dim grid As New UltraGrid()
            grid.Size = New Size(400, 300)
            form.Controls.Add(grid)
            grid.SetDataBinding(InfragisticsExample.GridExample.CreatePeople(), Nothing)
            Return grid
        End Function

        Private Shared Function Names(ByVal rows As RowsCollection) As String
            Dim list As New List(Of String)()
            For i As Integer = 0 To rows.Count - 1
                If Not rows(i).HiddenResolved Then list.Add(CStr(rows(i).Cells("Name").Value))
            Next
            Return String.Join(",", list.ToArray())
        End Function

        <Fact>
        Public Sub ExampleForm_ShowsTheGridDropDownAndCombo()
            Using form As Form = InfragisticsExample.GridExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Assert.Equal("35 people; oldest: Ola of Bergen; combo: Bergen", form.Controls("GridStatus").Text)
            End Using
        End Sub

        <Fact>
        Public Sub CellButton_ShowsTheNewPictureOnceItsCellsImageIsChanged()
            Using form As New Form()
                form.Show()
                Dim grid As New UltraGrid()
                grid.Size = New Size(400, 300)
                form.Controls.Add(grid)
                Dim pictures As New DataTable()
                pictures.Columns.Add("Picture", GetType(Image))
                Dim before As New Bitmap(8, 8), after As New Bitmap(8, 8)
                pictures.Rows.Add(before)
                grid.SetDataBinding(pictures, Nothing)
                Dim column As UltraGridColumn = grid.DisplayLayout.Bands(0).Columns("Picture")
                column.Style = ColumnStyle.Button
                column.ButtonDisplayStyle = UltraWinGrid.ButtonDisplayStyle.Always
                Application.DoEvents()
                Dim button As UIElement = grid.Rows(0).Cells("Picture").GetUIElement().GetDescendant(GetType(CellButtonUIElement))
                Assert.Same(before, DirectCast(button.GetDescendant(GetType(ImageUIElement)), ImageUIElement).Image)
                grid.Rows(0).Cells("Picture").Value = after
                grid.Size = New Size(420, 300)
                Application.DoEvents()
                button = grid.Rows(0).Cells("Picture").GetUIElement().GetDescendant(GetType(CellButtonUIElement))
                Assert.Same(after, DirectCast(button.GetDescendant(GetType(ImageUIElement)), ImageUIElement).Image)
            End Using
        End Sub

        <Fact>
        Public Sub Grid_DrawnEmptyThenBound_ShowsTheCellsOfItsRows()
            Using form As New Form()
                Dim grid As New UltraGrid()
                grid.Size = New Size(400, 300)
                form.Controls.Add(grid)
                form.Show()
                Application.DoEvents()
                grid.SetDataBinding(InfragisticsExample.GridExample.CreatePeople(), Nothing)
                Application.DoEvents()
                Assert.NotNull(grid.Rows(0).Cells("Name").GetUIElement())
            End Using
        End Sub

        <Fact>
        Public Sub CellsHasCell_IsFalseForAKeyThatNoColumnHas()
            Using form As New Form()
                Dim grid As UltraGrid = BoundGrid(form)
                Assert.False(grid.Rows(0).Cells.HasCell("Height"))
                Assert.Equal("Kari", grid.Rows(0).Cells("Name").Text)
                Assert.True(grid.Rows(0).Cells.HasCell("Name"))
            End Using
        End Sub

        <Fact>
        Public Sub UltraCombo_ANegativeMaxLengthIsRejectedNamingMaxLength()
            Using combo As New UltraCombo()
                combo.MaxLength = 10
                Dim e As ArgumentException = Assert.Throws(Of ArgumentException)(Sub() combo.MaxLength = -1)
                Assert.Equal("MaxLength", e.ParamName)
                Assert.Equal(10, combo.MaxLength)
            End Using
        End Sub

        <Fact>
        Public Sub GroupByBox_BandLabelsWithoutAForeColorDrawTheirCaptionInControlText()
            Using form As New Form()
                Dim grid As UltraGrid = BoundGrid(form)
                Dim drawn As New AppearanceData()
                grid.DisplayLayout.GroupByBox.ResolveBandLabelAppearance(drawn, AppearancePropFlags.ForeColor)
                Assert.Equal(SystemColors.ControlText, drawn.ForeColor)
                grid.DisplayLayout.GroupByBox.BandLabelAppearance.ForeColor = Color.Red
                drawn = New AppearanceData()
                grid.DisplayLayout.GroupByBox.ResolveBandLabelAppearance(drawn, AppearancePropFlags.ForeColor)
                Assert.Equal(Color.Red, drawn.ForeColor)
            End Using
        End Sub

        ''' <summary>The example's form, shown; its grid, combo and drop down are found by name.</summary>
        Private Shared Function ShowExample() As Form
            Dim form As Form = InfragisticsExample.GridExample.BuildForm()
            form.Show()
            Application.DoEvents()
            Return form
        End Function

        Private Shared Function Center(ByVal element As UIElement) As Point
            Dim r As Rectangle = element.Rect
            Return New Point(r.X + r.Width \ 2, r.Y + r.Height \ 2)
        End Function

        ''' <summary>A left click at the element's centre, on the control it is drawn on.</summary>
        Private Shared Sub Click(ByVal control As Control, ByVal element As UIElement)
            Dim p As Point = Center(element)
            MiscControlsTests.SendMouse(control, "OnMouseDown", p.X, p.Y)
            MiscControlsTests.SendMouse(control, "OnMouseUp", p.X, p.Y)
            Application.DoEvents()
        End Sub

        <Fact>
        Public Sub ExampleGrid_ShowsTheHeadersAndEachPersonsCellsUnderThem()
            Using form As Form = ShowExample()
                Dim grid As UltraGrid = DirectCast(form.Controls("PeopleGrid"), UltraGrid)
                Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
                Dim lastBottom As Integer = 0
                For Each row As UltraGridRow In grid.Rows.Cast(Of UltraGridRow)().Take(4)
                    For Each key As String In New String() {"Name", "City", "Age"}
                        Dim header As UIElement = band.Columns(key).Header.GetUIElement()
                        Dim cell As UIElement = row.Cells(key).GetUIElement()
                        Assert.IsType(Of CellUIElement)(cell)
                        Assert.True(cell.Rect.Top >= header.Rect.Bottom - 1 AndAlso grid.ClientRectangle.Contains(cell.Rect))
                        Assert.True(cell.Rect.Left >= header.Rect.Left - 1 AndAlso cell.Rect.Right <= header.Rect.Right + 1, key)
                        Assert.Equal(row.Cells(key).Text, DirectCast(cell.GetDescendant(GetType(TextUIElement)), TextUIElement).Text)
                    Next
                    Assert.True(row.GetUIElement().Rect.Top >= lastBottom - 1)
                    lastBottom = row.GetUIElement().Rect.Bottom
                Next
                Assert.Equal("Bergen", grid.Rows(0).Cells("City").Text)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleGrid_AClickOnACellActivatesItsRowAndWhatIsTypedThereGoesToTheRecord()
            Using form As Form = ShowExample()
                Dim grid As UltraGrid = DirectCast(form.Controls("PeopleGrid"), UltraGrid)
                Dim ola As UltraGridRow = grid.Rows(0)
                Click(grid, ola.Cells("Name").GetUIElement())
                Assert.Same(ola, grid.ActiveRow)
                Assert.True(ola.Cells("Name").IsInEditMode)
                Dim textBox As TextBox = grid.Controls.OfType(Of TextBox)().Single()
                textBox.Text = "Olav"
                Click(grid, grid.Rows(2).Cells("Age").GetUIElement())
                Assert.Same(grid.Rows(2), grid.ActiveRow)
                Assert.Equal("Olav", CType(grid.DataSource, DataTable).Rows(1)("Name"))
                Assert.Equal("Olav", DirectCast(ola.Cells("Name").GetUIElement().GetDescendant(GetType(TextUIElement)), TextUIElement).Text)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleGrid_AHeaderClickSortsByItsColumnAndTheNextClickTheOtherWay()
            Using form As Form = ShowExample()
                Dim grid As UltraGrid = DirectCast(form.Controls("PeopleGrid"), UltraGrid)
                Dim name As UltraGridColumn = grid.DisplayLayout.Bands(0).Columns("Name")
                Click(grid, name.Header.GetUIElement())
                Assert.EndsWith("Guest 35,Ingrid,Kari,Ola,Per", Names(grid.Rows))
                Assert.Equal(SortIndicator.None, grid.DisplayLayout.Bands(0).Columns("Age").SortIndicator)
                Assert.Equal("Guest 05", DirectCast(grid.Rows(0).Cells("Name").GetUIElement().GetDescendant(GetType(TextUIElement)), TextUIElement).Text)
                Click(grid, name.Header.GetUIElement())
                Assert.StartsWith("Per,Ola,Kari,Ingrid,Guest 35", Names(grid.Rows))
                Assert.Equal(SortIndicator.Descending, name.SortIndicator)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleCombo_DropsDownItsRowsAndAClickOnOnePicksIt()
            Using form As Form = ShowExample()
                Dim combo As UltraCombo = DirectCast(form.Controls("CityCombo"), UltraCombo)
                combo.ToggleDropdown()
                Application.DoEvents()
                Assert.True(combo.IsDroppedDown)
                Dim trondheim As UIElement = combo.Rows(2).GetUIElement()
                Assert.NotNull(combo.Rows(0).GetUIElement())
                Assert.True(trondheim.Control.Visible AndAlso trondheim.Control.ClientRectangle.Contains(trondheim.Rect))
                Click(trondheim.Control, trondheim)
                Assert.False(combo.IsDroppedDown)
                Assert.Equal("TRD", combo.Value)
                Assert.Equal("Trondheim", combo.Text)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleGrid_ACityCellDropsDownTheCitiesOfItsDropDown()
            Using form As Form = ShowExample()
                Dim grid As UltraGrid = DirectCast(form.Controls("PeopleGrid"), UltraGrid)
                Dim dropDown As UltraDropDown = DirectCast(form.Controls("CityDropDown"), UltraDropDown)
                Dim city As UltraGridCell = grid.Rows(0).Cells("City")
                Click(grid, city.GetUIElement())
                Assert.True(city.EditorResolved.DropDown())
                Application.DoEvents()
                Assert.True(dropDown.IsDroppedDown AndAlso dropDown.Visible)
                Assert.Equal(3, (From r As UltraGridRow In dropDown.Rows Where r.GetUIElement() IsNot Nothing).Count())
                Click(dropDown, dropDown.Rows(0).GetUIElement())
                Click(grid, grid.Rows(1).Cells("Age").GetUIElement())
                Assert.Equal("OSL", CType(grid.DataSource, DataTable).Rows(1)("City"))
            End Using
        End Sub

        ''' <summary>A key as Windows Forms gives it to the focused control (a dialog key goes up to its parents).</summary>
        Friend Shared Sub SendKey(ByVal control As Control, ByVal key As Keys)
            Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
            If CBool(GetType(Control).GetMethod("IsInputKey", flags).Invoke(control, New Object() {key})) OrElse Not CBool(GetType(Control).GetMethod("ProcessDialogKey", flags).Invoke(control, New Object() {key})) Then
                GetType(Control).GetMethod("OnKeyDown", flags).Invoke(control, New Object() {New KeyEventArgs(key)})
            End If
            Application.DoEvents()
        End Sub

        <Fact>
        Public Sub ExampleGrid_ShowsAScrollBarWhoseArrowAndTheWheelReachTheLastRow()
            Using form As Form = ShowExample()
                Dim grid As UltraGrid = DirectCast(form.Controls("PeopleGrid"), UltraGrid)
                Dim bar As UIElement = grid.Rows(0).GetUIElement().GetAncestor(GetType(DataAreaUIElement)).GetDescendant(GetType(RowScrollbarUIElement))
                Assert.NotNull(bar)
                Assert.Null(grid.Rows(34).GetUIElement())
                Dim down As UIElement = (From e As UIElement In bar.ChildElements Where TypeOf e Is Infragistics.Win.UltraWinScrollBar.ScrollArrowUIElement AndAlso DirectCast(e, Infragistics.Win.UltraWinScrollBar.ScrollArrowUIElement).Direction = ScrollButton.Down).Single()
                Click(grid, down)
                Assert.Same(grid.Rows(1), grid.ActiveRowScrollRegion.FirstRow)
                Assert.True(grid.Rows(1).GetUIElement().Rect.Top < grid.Rows(2).GetUIElement().Rect.Top)
                Dim wheel As Reflection.MethodInfo = GetType(Control).GetMethod("OnMouseWheel", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                wheel.Invoke(grid, New Object() {New MouseEventArgs(MouseButtons.None, 0, 100, 100, -120 * 20)})
                Application.DoEvents()
                Dim last As UIElement = grid.Rows(34).GetUIElement()
                Assert.True(last IsNot Nothing AndAlso grid.ClientRectangle.Contains(last.Rect))
            End Using
        End Sub

        <Fact>
        Public Sub ExampleGrid_TabAndTheArrowsMoveTheActiveCellAndCtrlEndReachesTheLastRow()
            Using form As Form = ShowExample()
                Dim grid As UltraGrid = DirectCast(form.Controls("PeopleGrid"), UltraGrid)
                Click(grid, grid.Rows(0).Cells("Name").GetUIElement())
                SendKey(grid.Controls.OfType(Of TextBox)().Single(), Keys.Tab)
                Assert.Same(grid.Rows(0).Cells("City"), grid.ActiveCell)
                SendKey(grid, Keys.Down)
                SendKey(grid, Keys.Right)
                Assert.Same(grid.Rows(1).Cells("Age"), grid.ActiveCell)
                SendKey(grid, Keys.Control Or Keys.End)
                Assert.Same(grid.Rows(34), grid.ActiveRow)
                Assert.True(grid.ClientRectangle.Contains(grid.Rows(34).GetUIElement().Rect))
            End Using
        End Sub

        <Fact>
        Public Sub ExampleGrid_DownOnTheLastRowLeavesTheFocusInTheGridAndCtrlHomeReachesTheFirstRow()
            Using form As Form = ShowExample()
                Dim grid As UltraGrid = DirectCast(form.Controls("PeopleGrid"), UltraGrid)
                Click(grid, grid.Rows(0).Cells("Name").GetUIElement())
                SendKey(grid.Controls.OfType(Of TextBox)().Single(), Keys.Tab)
                SendKey(grid, Keys.Control Or Keys.End)
                SendKey(grid, Keys.Down)
                Assert.True(grid.Focused)
                SendKey(grid, Keys.Control Or Keys.Home)
                Assert.Same(grid.Rows(0), grid.ActiveRow)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleGrid_EscapeRestoresTheCellF2TogglesEditModeAndAltDownDropsTheCitiesDown()
            Using form As Form = ShowExample()
                Dim grid As UltraGrid = DirectCast(form.Controls("PeopleGrid"), UltraGrid)
                Dim dropDown As UltraDropDown = DirectCast(form.Controls("CityDropDown"), UltraDropDown)
                Dim name As UltraGridCell = grid.Rows(0).Cells("Name")
                Click(grid, name.GetUIElement())
                Dim textBox As TextBox = grid.Controls.OfType(Of TextBox)().Single()
                textBox.Text = "zz"
                SendKey(textBox, Keys.Escape)
                Assert.False(name.IsInEditMode)
                Assert.Equal("Ola", name.Text)
                SendKey(grid, Keys.F2)
                Assert.True(name.IsInEditMode)
                SendKey(textBox, Keys.F2)
                Assert.False(name.IsInEditMode)
                SendKey(grid, Keys.Right)
                SendKey(grid, Keys.Alt Or Keys.Down)
                Assert.True(grid.Rows(0).Cells("City").IsInEditMode AndAlso dropDown.IsDroppedDown)
                Click(dropDown, dropDown.Rows(0).GetUIElement())
                Assert.Equal("Oslo", grid.Controls.OfType(Of TextBox)().Single().Text)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleGrid_ACityCellsDropDownButtonMakesItTheActiveCellAndKeepsThePickBefore()
            Using form As Form = ShowExample()
                Dim grid As UltraGrid = DirectCast(form.Controls("PeopleGrid"), UltraGrid)
                Dim dropDown As UltraDropDown = DirectCast(form.Controls("CityDropDown"), UltraDropDown)
                Dim button As Type = GetType(EditorWithTextAndDropDownUIElementBase.ComboDropDownButtonUIElement)
                Click(grid, grid.Rows(0).Cells("City").GetUIElement().GetDescendant(button))
                Click(dropDown, dropDown.Rows(0).GetUIElement())
                Click(grid, grid.Rows(2).Cells("City").GetUIElement().GetDescendant(button))
                Assert.Same(grid.Rows(2).Cells("City"), grid.ActiveCell)
                Assert.True(dropDown.IsDroppedDown)
                Assert.Equal("OSL", CType(grid.DataSource, DataTable).Rows(1)("City"))
            End Using
        End Sub

        <Fact>
        Public Sub ExampleGrid_APressFocusesTheGridAndTheCellLeftInEditByTheDataErrorKeepsTheKeyboard()
            Using form As Form = ShowExample()
                Dim grid As UltraGrid = DirectCast(form.Controls("PeopleGrid"), UltraGrid)
                form.ActiveControl = Nothing
                Click(grid, grid.Rows(0).Cells("Age").GetUIElement())
                Dim textBox As TextBox = grid.Controls.OfType(Of TextBox)().Single()
                Assert.True(textBox.Focused)
                textBox.Text = "abc"
                ' Mono gives a pressed control the focus, here the grid.
                grid.Focus()
                Click(grid, grid.Rows(2).Cells("Name").GetUIElement())
                Assert.True(textBox.Focused)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleGrid_DraggingTheAgeHeadersRightBorderWidensAge()
            Using form As Form = ShowExample()
                Dim grid As UltraGrid = DirectCast(form.Controls("PeopleGrid"), UltraGrid)
                Dim age As UltraGridColumn = grid.DisplayLayout.Bands(0).Columns("Age")
                Dim width As Integer = age.Width
                Dim r As Rectangle = age.Header.GetUIElement().Rect
                MiscControlsTests.SendMouse(grid, "OnMouseDown", r.Right - 1, r.Y + 5)
                MiscControlsTests.SendMouse(grid, "OnMouseMove", r.Right + 59, r.Y + 5)
                MiscControlsTests.SendMouse(grid, "OnMouseUp", r.Right + 59, r.Y + 5)
                Application.DoEvents()
                Assert.Equal(width + 60, age.Width)
                Assert.Equal(r.Right + 60, age.Header.GetUIElement().Rect.Right)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleGrid_NameWidenedPastTheViewShowsAScrollBarThatBringsAgeIntoViewAndNarrowedBackHidesIt()
            Using form As Form = ShowExample()
                Dim grid As UltraGrid = DirectCast(form.Controls("PeopleGrid"), UltraGrid)
                Dim name As UltraGridColumn = grid.DisplayLayout.Bands(0).Columns("Name")
                Dim r As Rectangle = name.Header.GetUIElement().Rect
                MiscControlsTests.SendMouse(grid, "OnMouseDown", r.Right - 1, r.Y + 5)
                MiscControlsTests.SendMouse(grid, "OnMouseMove", r.Right + 319, r.Y + 5)
                MiscControlsTests.SendMouse(grid, "OnMouseUp", r.Right + 319, r.Y + 5)
                Application.DoEvents()
                Dim dataArea As UIElement = grid.Rows(0).GetUIElement().GetAncestor(GetType(DataAreaUIElement))
                Dim bar As UIElement = (From e As UIElement In dataArea.ChildElements Where TypeOf e.PrimaryContext Is ColScrollRegion).Single()
                Assert.False(grid.ClientRectangle.Contains(grid.Rows(0).Cells("Age").GetUIElement().Rect))
                ' A click on the bar's track at its right end (a page to the right).
                Dim p As New Point(bar.Rect.Right - SystemInformation.HorizontalScrollBarArrowWidth - 2, bar.Rect.Y + bar.Rect.Height \ 2)
                MiscControlsTests.SendMouse(grid, "OnMouseDown", p.X, p.Y)
                MiscControlsTests.SendMouse(grid, "OnMouseUp", p.X, p.Y)
                Application.DoEvents()
                Dim age As UIElement = grid.Rows(0).Cells("Age").GetUIElement()
                Assert.True(dataArea.Rect.Contains(age.Rect))
                Click(grid, age)
                grid.Controls.OfType(Of TextBox)().Single().Text = "61"
                Click(grid, grid.Rows(2).Cells("Age").GetUIElement())
                Assert.Equal(61, CType(grid.DataSource, DataTable).Rows(1)("Age"))
                Dim scrolled As Rectangle = name.Header.GetUIElement().Rect
                MiscControlsTests.SendMouse(grid, "OnMouseDown", scrolled.Right - 1, scrolled.Y + 5)
                MiscControlsTests.SendMouse(grid, "OnMouseMove", scrolled.Right - 321, scrolled.Y + 5)
                MiscControlsTests.SendMouse(grid, "OnMouseUp", scrolled.Right - 321, scrolled.Y + 5)
                Application.DoEvents()
                dataArea = grid.Rows(0).GetUIElement().GetAncestor(GetType(DataAreaUIElement))
                Assert.Empty(From e As UIElement In dataArea.ChildElements Where TypeOf e.PrimaryContext Is ColScrollRegion)
                Assert.Equal(r, name.Header.GetUIElement().Rect)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleGrid_AnAgeThatIsNoNumberIsTheGridsDataErrorAndANumberIsThenTaken()
            Using form As Form = ShowExample()
                Dim grid As UltraGrid = DirectCast(form.Controls("PeopleGrid"), UltraGrid)
                Dim age As UltraGridCell = grid.Rows(0).Cells("Age")
                Click(grid, age.GetUIElement())
                Dim textBox As TextBox = grid.Controls.OfType(Of TextBox)().Single()
                textBox.Text = "abc"
                Click(grid, grid.Rows(2).Cells("Name").GetUIElement())
                Assert.StartsWith("Not taken: ", form.Controls("GridStatus").Text)
                Assert.True(age.IsInEditMode)
                textBox.Text = "52"
                Click(grid, grid.Rows(2).Cells("Name").GetUIElement())
                Assert.Equal(52, CType(grid.DataSource, DataTable).Rows(1)("Age"))
            End Using
        End Sub

        <Fact>
        Public Sub DisplayLayout_SavedWithACaptionAWidthAndASortOrderLoadsThemIntoAFreshGrid()
            Dim saved As New MemoryStream()
            Using form As Form = ShowExample()
                Dim band As UltraGridBand = DirectCast(form.Controls("PeopleGrid"), UltraGrid).DisplayLayout.Bands(0)
                band.Columns("Name").Header.Caption = "Person"
                band.Columns("Age").Width = 90
                band.SortedColumns.Clear()
                band.SortedColumns.Add(band.Columns("Name"), True)
                band.Layout.Save(saved)
            End Using
            Using form As Form = ShowExample()
                Dim grid As UltraGrid = DirectCast(form.Controls("PeopleGrid"), UltraGrid)
                saved.Position = 0
                grid.DisplayLayout.Load(saved)
                Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
                Assert.Equal("Person", band.Columns("Name").Header.Caption)
                Assert.Equal(90, band.Columns("Age").Width)
                Assert.Equal("Name", band.SortedColumns(0).Key)
                Assert.Equal(SortIndicator.Descending, band.Columns("Name").SortIndicator)
                Assert.Equal("Per", grid.Rows(0).Cells("Name").Text)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleCombo_DownSelectsTheNextCity()
            Using form As Form = ShowExample()
                Dim combo As UltraCombo = DirectCast(form.Controls("CityCombo"), UltraCombo)
                SendKey(combo, Keys.Down)
                Assert.Equal("TRD", combo.Value)
                Assert.Equal("Trondheim", combo.Text)
            End Using
        End Sub

        <Fact>
        Public Sub DisplayLayout_SavedAndLoadedKeepsAColumnsCellAppearance()
            Dim saved As New MemoryStream()
            Using form As Form = ShowExample()
                Dim grid As UltraGrid = DirectCast(form.Controls("PeopleGrid"), UltraGrid)
                Dim age As UltraGridColumn = grid.DisplayLayout.Bands(0).Columns("Age")
                age.CellAppearance.BackColor = Color.Yellow
                grid.DisplayLayout.Save(saved)
                ' The column saves its appearance under the name layouts saved before have it under.
                Dim entries As New SerializationInfo(GetType(UltraGridColumn), New FormatterConverter())
                DirectCast(age, ISerializable).GetObjectData(entries, New StreamingContext())
                Dim names As New List(Of String)()
                For Each entry As SerializationEntry In entries
                    names.Add(entry.Name)
                Next
                Assert.Contains("CellAppearanceHolder", names)
            End Using
            Using form As Form = ShowExample()
                Dim grid As UltraGrid = DirectCast(form.Controls("PeopleGrid"), UltraGrid)
                saved.Position = 0
                grid.DisplayLayout.Load(saved)
                Assert.Equal(Color.Yellow, grid.DisplayLayout.Bands(0).Columns("Age").CellAppearance.BackColor)
                Assert.False(grid.DisplayLayout.Bands(0).Columns("Name").HasCellAppearance)
                Application.DoEvents()
                Dim drawn As New AppearanceData()
                grid.Rows(0).Cells("Age").GetUIElement().ResolveAppearance(drawn, AppearancePropFlags.BackColor)
                Assert.Equal(Color.Yellow, drawn.BackColor)
            End Using
        End Sub

        <Fact>
        Public Sub UltraGrid_BindsAColumnPerFieldAndARowPerRecord()
            Using form As New Form()
                Dim grid As UltraGrid = BoundGrid(form)
                Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
                Assert.Equal(3, band.Columns.Count)
                Assert.Equal("City", band.Columns(1).Key)
                Assert.Equal(4, grid.Rows.Count)
                Assert.Equal(51, grid.Rows(1).Cells("Age").Value)
                ' A cell's value is written back to the record.
                grid.Rows(1).Cells("Age").Value = 52
                Assert.Equal(52, CType(grid.DataSource, DataTable).Rows(1)("Age"))
            End Using
        End Sub

        <Fact>
        Public Sub SortedColumns_OrderTheRowsAndRemovingThemRestoresTheListOrder()
            Using form As New Form()
                Dim grid As UltraGrid = BoundGrid(form)
                Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
                band.SortedColumns.Add(band.Columns("Age"), False)
                Assert.Equal("Ingrid,Kari,Per,Ola", Names(grid.Rows))
                band.Columns("Age").SortIndicator = SortIndicator.Descending
                band.SortedColumns.Add(band.Columns("Age"), True)
                Assert.Equal("Ola,Per,Kari,Ingrid", Names(grid.Rows))
                band.SortedColumns.Clear()
                Assert.Equal("Kari,Ola,Ingrid,Per", Names(grid.Rows))
            End Using
        End Sub

        <Fact>
        Public Sub ColumnFilters_HideTheRowsThatFailTheirConditions()
            Using form As New Form()
                Dim grid As UltraGrid = BoundGrid(form)
                Dim filter As ColumnFilter = grid.DisplayLayout.Bands(0).ColumnFilters("City")
                filter.FilterConditions.Add(FilterComparisionOperator.Equals, "OSL")
                Assert.Equal("Kari,Per", Names(grid.Rows))
                Assert.Equal(2, grid.Rows.VisibleRowCount)
                ' Or joins the conditions; And (the default) needs all of them.
                filter.FilterConditions.Add(FilterComparisionOperator.Equals, "TRD")
                Assert.Equal("", Names(grid.Rows))
                filter.LogicalOperator = FilterLogicalOperator.Or
                Assert.Equal("Kari,Ingrid,Per", Names(grid.Rows))
                filter.ClearFilterConditions()
                Assert.Equal(4, grid.Rows.VisibleRowCount)
            End Using
        End Sub

        <Fact>
        Public Sub ValueLists_ShowTheDisplayTextOfACellsValue()
            Using form As New Form()
                Dim grid As UltraGrid = BoundGrid(form)
                Dim dropDown As New UltraDropDown()
                form.Controls.Add(dropDown)
                dropDown.SetDataBinding(InfragisticsExample.GridExample.CreateCities(), Nothing)
                dropDown.ValueMember = "Code"
                dropDown.DisplayMember = "Name"
                grid.DisplayLayout.Bands(0).Columns("City").ValueList = dropDown
                Assert.Equal("Trondheim", grid.Rows(2).Cells("City").Text)
                ' The list maps a text back to its value, and an unknown value to no text.
                Dim index As Integer
                Assert.Equal("BRG", CType(dropDown, IValueList).GetValue("bergen", index))
                Assert.Equal(1, index)
                Assert.Null(CType(dropDown, IValueList).GetText("XXX", index))
                Assert.Equal(-1, index)
            End Using
        End Sub

        <Fact>
        Public Sub UltraCombo_ValueSelectsTheRowAndShowsItsText()
            Using form As New Form()
                Dim combo As New UltraCombo()
                form.Controls.Add(combo)
                combo.SetDataBinding(InfragisticsExample.GridExample.CreateCities(), Nothing)
                combo.ValueMember = "Code"
                combo.DisplayMember = "Name"
                combo.Value = "TRD"
                Assert.Equal("Trondheim", combo.Text)
                Assert.Equal(2, combo.SelectedRow.Index)
            End Using
        End Sub

        <Fact>
        Public Sub DisplayLayout_SavedAndLoadedKeepsABandsSpecialRowPromptField()
            Dim saved As New MemoryStream()
            Using form As Form = ShowExample()
                Dim grid As UltraGrid = DirectCast(form.Controls("PeopleGrid"), UltraGrid)
                grid.DisplayLayout.Bands(0).SpecialRowPromptField = "Name"
                grid.DisplayLayout.Save(saved)
            End Using
            Using form As Form = ShowExample()
                Dim grid As UltraGrid = DirectCast(form.Controls("PeopleGrid"), UltraGrid)
                saved.Position = 0
                grid.DisplayLayout.Load(saved)
                Assert.Equal("Name", grid.DisplayLayout.Bands(0).SpecialRowPromptField)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleGrid_ALockedWidthColumnKeepsItsWidthWhenItsHeadersBorderIsDragged()
            Using form As Form = ShowExample()
                Dim grid As UltraGrid = DirectCast(form.Controls("PeopleGrid"), UltraGrid)
                Dim age As UltraGridColumn = grid.DisplayLayout.Bands(0).Columns("Age")
                age.LockedWidth = True
                Dim width As Integer = age.Width
                Dim r As Rectangle = age.Header.GetUIElement().Rect
                MiscControlsTests.SendMouse(grid, "OnMouseDown", r.Right - 1, r.Y + 5)
                MiscControlsTests.SendMouse(grid, "OnMouseMove", r.Right + 59, r.Y + 5)
                MiscControlsTests.SendMouse(grid, "OnMouseUp", r.Right + 59, r.Y + 5)
                Application.DoEvents()
                Assert.Equal(width, age.Width)
                ' A MaxWidth equal to the MinWidth holds the width set in code as well.
                Dim name As UltraGridColumn = grid.DisplayLayout.Bands(0).Columns("Name")
                name.MinWidth = 80
                name.MaxWidth = 80
                name.Width = 150
                Assert.Equal(80, name.Width)
            End Using
        End Sub

        <Fact>
        Public Sub Column_ResetPutsThePadCharBack()
            Dim column As New UltraGridColumn("Code")
            column.PadChar = "*"c
            column.Reset()
            Assert.Equal(" "c, column.PadChar)
        End Sub

        <Fact>
        Public Sub Column_AnEditorSetBeforeTheColumnIsInABandIsKeptAndCanBeReset()
            Dim column As New UltraGridColumn("Code")
            Dim editor As New EditorWithText()
            column.Editor = editor
            Assert.Same(editor, column.Editor)
            column.Editor = Nothing
            column.Editor = editor
            Assert.Same(editor, column.Editor)
        End Sub

        <Fact>
        Public Sub Column_ASortComparerSetBeforeTheColumnIsInABandIsKept()
            Dim column As New UltraGridColumn("Code")
            Dim comparer As System.Collections.IComparer = StringComparer.Ordinal
            column.SortComparer = comparer
            Assert.Same(comparer, column.SortComparer)
        End Sub

    End Class

End Namespace
