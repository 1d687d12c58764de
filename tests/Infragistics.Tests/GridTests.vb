' Tests of the control suite's grid family (003): the grid, the drop down and the combo, one short test a control,
' then the rules they rest on: binding rows and columns from a data source, sorting, filtering, value lists.
Imports System.Data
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
                Assert.Equal("4 people; oldest: Ola of Bergen; combo: Bergen", form.Controls("GridStatus").Text)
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

    End Class

End Namespace
