' Example of the control suite's grid family (Infragistics): a grid bound to a small DataTable, whose City column picks its
' value from an UltraDropDown, and an UltraCombo, each created on a form and driven through the family's code.
' Run: xvfb-run -a mono bin/Debug/net48/Infragistics.Example.exe Grid [--close]
Imports System.Data
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

Namespace InfragisticsExample

    Public Module GridExample

        ''' <summary>The cities the drop down and the combo offer: a code (the value) and a name (the text).</summary>
        Public Function CreateCities() As DataTable
            Dim cities As New DataTable("Cities")
            cities.Columns.Add("Code", GetType(String))
            cities.Columns.Add("Name", GetType(String))
            cities.Rows.Add("OSL", "Oslo")
            cities.Rows.Add("BRG", "Bergen")
            cities.Rows.Add("TRD", "Trondheim")
            Return cities
        End Function

        ''' <summary>The people the grid shows: a name, a city code and an age.</summary>
        Public Function CreatePeople() As DataTable
            Dim people As New DataTable("People")
            people.Columns.Add("Name", GetType(String))
            people.Columns.Add("City", GetType(String))
            people.Columns.Add("Age", GetType(Integer))
            people.Rows.Add("Kari", "OSL", 34)
            people.Rows.Add("Ola", "BRG", 51)
            people.Rows.Add("Ingrid", "TRD", 28)
            people.Rows.Add("Per", "OSL", 45)
            Return people
        End Function

        Public Function BuildForm() As Form
            Dim form As New Form()
            form.Text = "Infragistics grid family"
            form.ClientSize = New Size(640, 420)

            ' The drop down of cities: the City column's value list (its rows stand for the Code, show the Name).
            Dim dropDown As New UltraDropDown()
            dropDown.Name = "CityDropDown"
            dropDown.Visible = False
            dropDown.SetDataBinding(CreateCities(), Nothing)
            dropDown.ValueMember = "Code"
            dropDown.DisplayMember = "Name"
            form.Controls.Add(dropDown)

            ' The grid of people, sorted by age (oldest first), its City cells showing the city names.
            Dim grid As New UltraGrid()
            grid.Name = "PeopleGrid"
            grid.Location = New Point(10, 10)
            grid.Size = New Size(400, 300)
            form.Controls.Add(grid)
            ' More people than the grid shows at once: the rest are reached by scrolling.
            Dim people As DataTable = CreatePeople()
            For i As Integer = 5 To 35
                people.Rows.Add("Guest " & i.ToString("00"), "TRD", 14 + i)
            Next
            grid.SetDataBinding(people, Nothing)
            Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
            band.Columns("City").ValueList = dropDown
            band.SortedColumns.Add(band.Columns("Age"), True)

            ' The combo of cities, showing Bergen.
            Dim combo As New UltraCombo()
            combo.Name = "CityCombo"
            combo.Location = New Point(420, 10)
            combo.Size = New Size(200, 22)
            form.Controls.Add(combo)
            combo.SetDataBinding(CreateCities(), Nothing)
            combo.ValueMember = "Code"
            combo.DisplayMember = "Name"
            combo.Value = "BRG"

            Dim status As New Label()
            status.Name = "GridStatus"
            status.Location = New Point(10, 320)
            status.Size = New Size(600, 20)
            form.Controls.Add(status)
            ' A value the cell's field can't take is the grid's data error: it shows here, and the cell stays in edit mode.
            AddHandler grid.Error, Sub(s, e) status.Text = "Not taken: " & e.DataErrorInfo.ErrorText
            AddHandler form.Shown, Sub(s, e)
                                       Dim first As UltraGridRow = grid.Rows(0)
                                       status.Text = grid.Rows.Count & " people; oldest: " & first.Cells("Name").Text & " of " & first.Cells("City").Text & "; combo: " & combo.Text
                                   End Sub
            Return form
        End Function

    End Module

End Namespace
