' Example of the control suite's Misc controls (Infragistics): puts each on a form and drives it.
' Run: xvfb-run -a mono bin/Debug/net48/Infragistics.Example.exe [family] [--close]
Imports Infragistics.Win.Misc
Imports Infragistics.Win.Misc.CommonControls
Imports Infragistics.Win.Layout

Namespace InfragisticsExample

    Public Module Program

        Public Function BuildForm() As Form
            Dim form As New Form()
            form.Text = "Infragistics Misc controls"
            form.ClientSize = New Size(640, 420)

            Dim label As New UltraLabel()
            label.Text = "UltraLabel: the Misc controls"
            label.Location = New Point(10, 10)
            label.Size = New Size(300, 20)
            form.Controls.Add(label)

            Dim button As New UltraButton()
            button.Text = "UltraButton"
            button.Location = New Point(10, 40)
            button.Size = New Size(120, 28)
            AddHandler button.Click, Sub(s, e) label.Text = "UltraButton clicked"
            form.Controls.Add(button)

            Dim popupList As New ListBox()
            popupList.Items.AddRange(New Object() {"One", "Two", "Three"})
            popupList.Size = New Size(120, 60)
            Dim popup As New UltraPopupControlContainer()
            popup.PopupControl = popupList

            Dim dropDown As New UltraDropDownButton()
            dropDown.Text = "UltraDropDownButton"
            dropDown.Location = New Point(140, 40)
            dropDown.Size = New Size(160, 28)
            dropDown.PopupItem = popup
            form.Controls.Add(dropDown)

            Dim group As New UltraGroupBox()
            group.Text = "UltraGroupBox"
            group.Location = New Point(10, 80)
            group.Size = New Size(300, 140)
            form.Controls.Add(group)

            Dim flow As New UltraFlowLayoutManager()
            flow.ContainerControl = group
            For i As Integer = 1 To 4
                Dim b As New UltraButton()
                b.Text = "Flow " & i
                b.Size = New Size(80, 24)
                group.Controls.Add(b)
            Next

            Dim expandable As New UltraExpandableGroupBox()
            expandable.Text = "UltraExpandableGroupBox"
            expandable.Location = New Point(320, 10)
            expandable.Size = New Size(300, 210)
            form.Controls.Add(expandable)

            Dim gridBag As New UltraGridBagLayoutManager()
            gridBag.ContainerControl = expandable.Panel
            Dim cell1 As New UltraLabel()
            cell1.Text = "Cell (0,0)"
            Dim cell2 As New UltraLabel()
            cell2.Text = "Cell (1,0)"
            Dim cell3 As New UltraButton()
            cell3.Text = "Cell (0,1) spans two"
            expandable.Panel.Controls.Add(cell1)
            expandable.Panel.Controls.Add(cell2)
            expandable.Panel.Controls.Add(cell3)
            gridBag.SetGridBagConstraint(cell1, New GridBagConstraint(0, 0))
            gridBag.SetGridBagConstraint(cell2, New GridBagConstraint(1, 0))
            gridBag.SetGridBagConstraint(cell3, New GridBagConstraint(0, 1, 2, 1))

            Dim animation As New AnimationControl()
            animation.Location = New Point(10, 230)
            animation.Size = New Size(120, 60)
            form.Controls.Add(animation)

            Return form
        End Function

        <STAThread()>
        Public Sub Main(ByVal args As String())
            Application.EnableVisualStyles()
            Dim form As Form = BuildForm()
            ' A family's name as the first argument shows that family's form (its <Family>Example module).
            If args.Length > 0 AndAlso args(0) <> "--close" Then
                form = CType(Type.GetType("InfragisticsExample." & args(0) & "Example", True, True).GetMethod("BuildForm").Invoke(Nothing, Nothing), Form)
            End If
            If args.Length > 0 AndAlso args(args.Length - 1) = "--close" Then
                AddHandler form.Shown, Sub(s, e)
                                           Application.DoEvents()
                                           Console.WriteLine("Shown: " & form.Controls.Count & " controls")
                                           form.Close()
                                       End Sub
            End If
            Application.Run(form)
        End Sub

    End Module

End Namespace
