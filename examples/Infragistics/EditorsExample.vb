' Example of the control suite's editors family (Infragistics): the text, combo, numeric, currency, check, option set, font
' name, time zone and picture box editors, the calculator and its drop-down, and the masked edit, each created on a
' form and driven through its own code.
' Run: xvfb-run -a mono bin/Debug/net48/Infragistics.Example.exe Editors [--close]
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinEditors.UltraWinCalc
Imports Infragistics.Win.UltraWinMaskedEdit

Namespace InfragisticsExample

    Public Module EditorsExample

        Private Function Place(ByVal form As Form, ByVal control As Control, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) As Control
            control.Bounds = New Rectangle(x, y, width, height)
            form.Controls.Add(control)
            Return control
        End Function

        Public Function BuildForm() As Form
            Dim form As New Form()
            form.Text = "Infragistics editors"
            form.ClientSize = New Size(660, 470)

            Dim status As New Label()
            status.Name = "Status"
            Place(form, status, 10, 440, 640, 20)

            Dim text As New UltraTextEditor()
            text.Name = "TextEditor"
            Place(form, text, 10, 10, 200, 22)
            text.Text = "UltraTextEditor"

            Dim combo As New UltraComboEditor()
            combo.Name = "ComboEditor"
            combo.Items.Add(1, "One")
            combo.Items.Add(2, "Two")
            combo.Items.Add(3, "Three")
            Place(form, combo, 220, 10, 200, 22)
            combo.SelectedIndex = 1

            Dim numeric As New UltraNumericEditor()
            numeric.Name = "NumericEditor"
            numeric.MinValue = 0
            numeric.MaxValue = 1000
            Place(form, numeric, 10, 42, 200, 22)
            numeric.Value = 42

            Dim currency As New UltraCurrencyEditor()
            currency.Name = "CurrencyEditor"
            Place(form, currency, 220, 42, 200, 22)
            currency.Value = 1234.5D

            Dim check As New UltraCheckEditor()
            check.Name = "CheckEditor"
            check.Text = "UltraCheckEditor"
            Place(form, check, 10, 74, 200, 22)
            check.Checked = True

            Dim options As New UltraOptionSet()
            options.Name = "OptionSet"
            options.Items.Add("Red", "Red")
            options.Items.Add("Green", "Green")
            options.Items.Add("Blue", "Blue")
            Place(form, options, 220, 74, 200, 70)
            options.CheckedIndex = 2

            Dim font As New UltraFontNameEditor()
            font.Name = "FontNameEditor"
            Place(form, font, 10, 150, 200, 22)
            If font.Items.Count > 0 Then font.SelectedIndex = 0

            Dim timeZone As New UltraTimeZoneEditor()
            timeZone.Name = "TimeZoneEditor"
            Place(form, timeZone, 220, 150, 200, 22)
            If timeZone.Items.Count > 0 Then timeZone.SelectedIndex = 0

            Dim picture As New UltraPictureBox()
            picture.Name = "PictureBox"
            Dim bitmap As New Bitmap(48, 48)
            Using g As Graphics = Graphics.FromImage(bitmap)
                g.Clear(Color.SteelBlue)
                g.FillEllipse(Brushes.Gold, 8, 8, 32, 32)
            End Using
            picture.Image = bitmap
            Place(form, picture, 440, 10, 64, 64)

            Dim calculator As New UltraCalculator()
            calculator.Name = "Calculator"
            Place(form, calculator, 10, 182, 260, 240)
            ' 12 + 30 = : the calculator's own buttons do the arithmetic.
            calculator.ParseString("12+30=")

            Dim calcDropDown As New UltraCalculatorDropDown()
            calcDropDown.Name = "CalculatorDropDown"
            Place(form, calcDropDown, 290, 182, 160, 22)
            calcDropDown.Value = 7.5D

            Dim masked As New UltraMaskedEdit()
            masked.Name = "MaskedEdit"
            masked.InputMask = "(###) ###-####"
            Place(form, masked, 290, 214, 160, 22)
            masked.Text = "5551234567"

            Dim showStatus As Action = Sub() status.Text = String.Format("Calculator: {0}; masked: {1}; combo: {2}; check: {3}", calculator.Text, masked.Text, combo.Text, check.Checked)
            showStatus()
            ' What is typed into the masked edit shows in the status line (its Text).
            AddHandler masked.TextChanged, Sub(sender As Object, e As EventArgs) showStatus()
            Return form
        End Function

    End Module

End Namespace
