' Tests of the control suite's editors family (Infragistics): one short test a control (created, driven, its result read
' back), then the rules the family rests on: the calculator's arithmetic, numeric and currency values and limits,
' mask input and display.
Imports System.Globalization
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinEditors.UltraWinCalc
Imports Infragistics.Win.UltraWinMaskedEdit

Namespace InfragisticsTests

    Public Class EditorsTests

        ''' <summary>A shown form with the controls; a text box before them takes the focus, so they show their
        ''' values outside edit mode until a test focuses one.</summary>
        Private Shared Function ShowOnForm(ByVal ParamArray controls As Control()) As Form
            Dim form As New Form()
            form.ClientSize = New Size(400, 300)
            Dim focusTaker As New TextBox()
            focusTaker.Bounds = New Rectangle(0, 280, 50, 20)
            form.Controls.Add(focusTaker)
            form.Controls.AddRange(controls)
            form.Show()
            focusTaker.Focus()
            Application.DoEvents()
            Return form
        End Function

        ''' <summary>The calculator after the keys of text were pushed, as its display shows it.</summary>
        Private Shared Function Calculate(ByVal text As String) As String
            Using calculator As New UltraCalculator()
                calculator.ParseString(text)
                Return calculator.Text
            End Using
        End Function

#Region "The example and one test a control"

        <Fact>
        Public Sub ExampleForm_ShowsEveryEditorOfTheFamily()
            Using form As Form = InfragisticsExample.EditorsExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim types As New List(Of Type)()
                For Each c As Control In form.Controls
                    types.Add(c.GetType())
                Next
                For Each t As Type In New Type() {GetType(UltraTextEditor), GetType(UltraComboEditor), GetType(UltraNumericEditor), GetType(UltraCurrencyEditor), GetType(UltraCheckEditor), GetType(UltraOptionSet), GetType(UltraFontNameEditor), GetType(UltraTimeZoneEditor), GetType(UltraPictureBox), GetType(UltraCalculator), GetType(UltraCalculatorDropDown), GetType(UltraMaskedEdit)}
                    Assert.Contains(t, types)
                Next
                Assert.Equal("Calculator: 42; masked: (555) 123-4567; combo: Two; check: True", form.Controls("Status").Text)
            End Using
        End Sub

        <Fact>
        Public Sub UltraTextEditor_TypingInItsTextBox_ChangesTextAndRaisesValueChanged()
            Dim editor As New UltraTextEditor()
            editor.Bounds = New Rectangle(10, 10, 200, 22)
            Using form As Form = ShowOnForm(editor)
                Dim changes As Integer = 0
                AddHandler editor.ValueChanged, Sub(s, e) changes += 1
                editor.Focus()
                Application.DoEvents()
                ' Focus puts the editor in edit mode: its text box covers the control and takes the typing.
                Dim box As TextBox = editor.Controls.OfType(Of TextBox)().Single()
                box.Text = "typed"
                Assert.Equal("typed", editor.Text)
                Assert.Equal(1, changes)
            End Using
        End Sub

        <Fact>
        Public Sub UltraComboEditor_SelectingAnItem_GivesItsTextAndDataValue()
            Dim combo As New UltraComboEditor()
            combo.Items.Add(10, "Ten")
            combo.Items.Add(20, "Twenty")
            combo.Bounds = New Rectangle(10, 10, 200, 22)
            Using form As Form = ShowOnForm(combo)
                combo.SelectedIndex = 1
                Assert.Equal("Twenty", combo.Text)
                Assert.Equal(20, combo.Value)
                combo.Value = 10
                Assert.Equal(0, combo.SelectedIndex)
            End Using
        End Sub

        <Fact>
        Public Sub UltraNumericEditor_Value_ShowsAsItsText()
            Dim numeric As New UltraNumericEditor()
            numeric.Bounds = New Rectangle(10, 10, 120, 22)
            Using form As Form = ShowOnForm(numeric)
                numeric.Value = 1234
                Assert.Equal("1234", numeric.Text)
            End Using
        End Sub

        <Fact>
        Public Sub UltraCurrencyEditor_Value_ShowsAsMoneyOfItsCulture()
            Dim currency As New UltraCurrencyEditor()
            currency.FormatProvider = New CultureInfo("en-US")
            currency.Bounds = New Rectangle(10, 10, 120, 22)
            Using form As Form = ShowOnForm(currency)
                currency.Value = 1234.5D
                Assert.Equal("$1,234.50", currency.Text)
            End Using
        End Sub

        <Fact>
        Public Sub UltraCheckEditor_Click_ChecksAndUnchecks()
            Dim check As New UltraCheckEditor()
            check.Text = "Check"
            check.Bounds = New Rectangle(10, 10, 120, 22)
            Using form As Form = ShowOnForm(check)
                MiscControlsTests.SendMouse(check, "OnMouseDown", 8, 11)
                MiscControlsTests.SendMouse(check, "OnMouseUp", 8, 11)
                Assert.True(check.Checked)
                MiscControlsTests.SendMouse(check, "OnMouseDown", 8, 11)
                MiscControlsTests.SendMouse(check, "OnMouseUp", 8, 11)
                Assert.Equal(CheckState.Unchecked, check.CheckState)
            End Using
        End Sub

        <Fact>
        Public Sub UltraOptionSet_ClickOnAnItem_ChecksItAndGivesItsValue()
            Dim options As New UltraOptionSet()
            options.Items.Add("a", "Alpha")
            options.Items.Add("b", "Beta")
            options.Bounds = New Rectangle(10, 10, 150, 80)
            Using form As Form = ShowOnForm(options)
                ' The second item's row starts one row height below the first.
                Dim rowHeight As Integer = Math.Max(16, options.Font.Height + 2)
                MiscControlsTests.SendMouse(options, "OnMouseDown", 10, rowHeight + rowHeight \ 2 + 2)
                Assert.Equal(1, options.CheckedIndex)
                Assert.Equal("b", options.Value)
                Assert.Equal("Beta", options.Text)
            End Using
        End Sub

        <Fact>
        Public Sub UltraFontNameEditor_ListsTheInstalledFonts()
            Dim fontEditor As New UltraFontNameEditor()
            fontEditor.Bounds = New Rectangle(10, 10, 200, 22)
            Using form As Form = ShowOnForm(fontEditor)
                Dim family As String = New System.Drawing.Text.InstalledFontCollection().Families(0).Name
                Assert.True(fontEditor.Items.Count > 0)
                fontEditor.Value = family
                Assert.Equal(family, fontEditor.Text)
            End Using
        End Sub

        <Fact>
        Public Sub UltraTimeZoneEditor_ListsTheMachinesTimeZones()
            Dim zones As New UltraTimeZoneEditor()
            zones.Bounds = New Rectangle(10, 10, 200, 22)
            Using form As Form = ShowOnForm(zones)
                Dim first As TimeZoneInfo = TimeZoneInfo.GetSystemTimeZones()(0)
                Assert.Equal(TimeZoneInfo.GetSystemTimeZones().Count, zones.Items.Count)
                zones.SelectedIndex = 0
                Assert.Equal(first.DisplayName, zones.Text)
            End Using
        End Sub

        <Fact>
        Public Sub UltraPictureBox_DrawsItsImage()
            Dim image As New Bitmap(20, 20)
            Using g As Graphics = Graphics.FromImage(image)
                g.Clear(Color.Red)
            End Using
            Dim picture As New UltraPictureBox()
            picture.Bounds = New Rectangle(0, 0, 40, 40)
            picture.Image = image
            Using form As Form = ShowOnForm(picture)
                Using shot As New Bitmap(40, 40)
                    picture.DrawToBitmap(shot, New Rectangle(0, 0, 40, 40))
                    Assert.Equal(Color.Red.ToArgb(), shot.GetPixel(20, 20).ToArgb())
                End Using
            End Using
        End Sub

        <Fact>
        Public Sub UltraCalculator_PushingItsButtons_Calculates()
            Dim calculator As New UltraCalculator()
            calculator.Bounds = New Rectangle(0, 0, 260, 240)
            Using form As Form = ShowOnForm(calculator)
                For Each key As String In New String() {"7", "*", "6", "="}
                    calculator.PushButton(key)
                Next
                Assert.Equal("42", calculator.Text)
                Assert.Equal(42D, calculator.DisplayValue)
            End Using
        End Sub

        <Fact>
        Public Sub UltraCalculatorDropDown_Value_ShowsAsItsText()
            Dim dropDown As New UltraCalculatorDropDown()
            dropDown.Bounds = New Rectangle(10, 10, 150, 22)
            Using form As Form = ShowOnForm(dropDown)
                dropDown.Value = 2.25D
                Assert.Equal("2.25", dropDown.Text)
            End Using
        End Sub

        <Fact>
        Public Sub UltraMaskedEdit_TypedText_ShowsWithTheMasksLiterals()
            Dim masked As New UltraMaskedEdit()
            masked.InputMask = "(###) ###-####"
            masked.Bounds = New Rectangle(10, 10, 150, 22)
            Using form As Form = ShowOnForm(masked)
                masked.Text = "5551234567"
                Assert.Equal("(555) 123-4567", masked.Text)
                Assert.Equal("5551234567", masked.GetText(MaskMode.Raw))
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_CalculatorDropDown_OpensAtItsSizeWithItsButtons_AndOKPutsTheResultInTheEditor()
            Using form As Form = InfragisticsExample.EditorsExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim dropDown As UltraCalculatorDropDown = DirectCast(form.Controls("CalculatorDropDown"), UltraCalculatorDropDown)
                dropDown.Focus()
                Application.DoEvents()
                ' The drop-down button sits at the right end of the control.
                MiscControlsTests.SendMouse(dropDown, "OnMouseDown", dropDown.Width - 6, dropDown.Height \ 2)
                MiscControlsTests.SendMouse(dropDown, "OnMouseUp", dropDown.Width - 6, dropDown.Height \ 2)
                Application.DoEvents()
                Assert.True(dropDown.IsDroppedDown)

                Dim host As CalcDropDownHost = Application.OpenForms.OfType(Of Form)().SelectMany(Function(f) f.Controls.OfType(Of CalcDropDownHost)()).Single()
                Assert.Equal(New Size(264, 250), dropDown.DropDownSize)
                Assert.Equal(dropDown.DropDownSize, host.Size)
                Dim buttons As List(Of CalcDropDownHostButtonUIElement) = DirectCast(host.GetType().GetProperty("ControlUIElement", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(host, Nothing), UIElement).ChildElements.OfType(Of CalcDropDownHostButtonUIElement)().ToList()
                Assert.Equal(New String() {"OK", "Cancel"}, buttons.Select(Function(b) b.Text).ToArray())
                Assert.True(host.ClientRectangle.Contains(buttons(1).Rect))

                For Each key As String In New String() {"1", "2", "+", "3", "="}
                    dropDown.PushButton(key)
                Next
                Dim ok As Rectangle = buttons(0).Rect
                MiscControlsTests.SendMouse(host, "OnMouseDown", ok.X + ok.Width \ 2, ok.Y + ok.Height \ 2)
                MiscControlsTests.SendMouse(host, "OnMouseUp", ok.X + ok.Width \ 2, ok.Y + ok.Height \ 2)
                Application.DoEvents()
                Assert.False(dropDown.IsDroppedDown)
                Assert.Equal(15D, Convert.ToDecimal(dropDown.Value))
                Assert.Equal("15", dropDown.Text)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_TypingIntoTheMaskedEdit_SetsItsText()
            Using form As Form = InfragisticsExample.EditorsExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim masked As UltraMaskedEdit = DirectCast(form.Controls("MaskedEdit"), UltraMaskedEdit)
                ' One edit box, the one its editor types through.
                Dim box As TextBox = masked.Controls.OfType(Of TextBox)().Single()
                masked.Focus()
                Application.DoEvents()
                box.SelectAll()
                Dim keyPress As Reflection.MethodInfo = GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                For Each c As Char In "21x2y5"
                    keyPress.Invoke(box, New Object() {New KeyPressEventArgs(c)})
                Next
                Assert.Equal("(212) 5__-____", box.Text)
                form.Controls("TextEditor").Focus()
                Application.DoEvents()
                Assert.Equal("(212) 5  -    ", masked.Text)
                Assert.Equal("2125", masked.GetText(MaskMode.Raw))
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_F4AndAltDownInTheCombosOpenList_TakeTheHighlightedItem_EscapeReverts()
            Using form As Form = InfragisticsExample.EditorsExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim combo As UltraComboEditor = DirectCast(form.Controls("ComboEditor"), UltraComboEditor)
                ' A click into the combo's text, as Windows Forms gives it: the control is selected on the press, then gets it.
                combo.Select()
                MiscControlsTests.SendMouse(combo, "OnMouseDown", 40, combo.Height \ 2)
                MiscControlsTests.SendMouse(combo, "OnMouseUp", 40, combo.Height \ 2)
                Application.DoEvents()
                Dim box As TextBox = combo.Controls.OfType(Of TextBox)().Single()
                Dim openList As Func(Of ValueListDropDown) = Function() Application.OpenForms.OfType(Of Form)().SelectMany(Function(f) f.Controls.OfType(Of ValueListDropDown)()).Single()
                ' Opened, moved in and closed by keys: F4 and Alt+Down take the highlighted item, Escape the one before.
                Dim steps As New List(Of Tuple(Of Keys, Keys, Keys, String)) From {
                    Tuple.Create(Keys.F4, Keys.Down, Keys.F4, "Three"),
                    Tuple.Create(Keys.Alt Or Keys.Down, Keys.Up, Keys.Alt Or Keys.Down, "Two"),
                    Tuple.Create(Keys.F4, Keys.Down, Keys.Escape, "Two")}
                For Each s As Tuple(Of Keys, Keys, Keys, String) In steps
                    GridTests.SendKey(box, s.Item1)
                    Dim list As ValueListDropDown = openList()
                    GridTests.SendKey(list, s.Item2)
                    GridTests.SendKey(list, s.Item3)
                    Assert.False(list.DroppedDown)
                    Assert.Equal(s.Item4, combo.Text)
                Next
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_CalculatorOpenedFromItsArrow_ClosesOnEscape_AndOnAClickOnTheCombosArrow()
            Using form As Form = InfragisticsExample.EditorsExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Dim dropDown As UltraCalculatorDropDown = DirectCast(form.Controls("CalculatorDropDown"), UltraCalculatorDropDown)
                Dim combo As UltraComboEditor = DirectCast(form.Controls("ComboEditor"), UltraComboEditor)
                ' A click on a control's arrow, as Windows Forms gives it: the control is selected on the press, then gets it.
                Dim clickArrow As Action(Of Control) = Sub(c As Control)
                                                           c.Select()
                                                           MiscControlsTests.SendMouse(c, "OnMouseDown", c.Width - 6, c.Height \ 2)
                                                           MiscControlsTests.SendMouse(c, "OnMouseUp", c.Width - 6, c.Height \ 2)
                                                           Application.DoEvents()
                                                       End Sub
                clickArrow(dropDown)
                Assert.True(dropDown.IsDroppedDown)
                ' The keyboard stays with the drop-down's text box: Escape closes the calculator, the value stays.
                Dim box As TextBox = dropDown.Controls.OfType(Of TextBox)().Single()
                Assert.True(box.Focused)
                GridTests.SendKey(box, Keys.Escape)
                Assert.False(dropDown.IsDroppedDown)
                Assert.Equal(7.5D, Convert.ToDecimal(dropDown.Value))
                clickArrow(dropDown)
                clickArrow(combo)
                Assert.True(Application.OpenForms.OfType(Of Form)().SelectMany(Function(f) f.Controls.OfType(Of ValueListDropDown)()).Single().DroppedDown)
                Assert.False(dropDown.IsDroppedDown)
            End Using
        End Sub

#End Region

#Region "Calculator arithmetic"

        <Fact>
        Public Sub Calculator_WorksOperatorsOutLeftToRight()
            Assert.Equal("20", Calculate("2+3*4="))
            Assert.Equal("2.5", Calculate("10/4="))
            Assert.Equal("-3", Calculate("2-5="))
        End Sub

        <Fact>
        Public Sub Calculator_DivisionByZero_FailsAndShowsAnErrorUntilCleared()
            Dim calculator As New UltraCalculator()
            calculator.Bounds = New Rectangle(0, 0, 260, 240)
            Using form As Form = ShowOnForm(calculator)
                Dim failures As Integer = 0
                AddHandler calculator.DefaultCalculationFail, Sub(s, e) failures += 1
                calculator.ParseString("5/0=")
                Assert.Equal(1, failures)
                Assert.False(Decimal.TryParse(calculator.Text, 0D))
                calculator.PushButton("C")
                Assert.Equal("0", calculator.Text)
            End Using
        End Sub

        <Fact>
        Public Sub Calculator_MemoryAddsAndRecalls()
            Using calculator As New UltraCalculator()
                calculator.ParseString("4:p")
                calculator.ParseString("6:p")
                calculator.ParseString(":r")
                Assert.Equal("10", calculator.Text)
                calculator.ParseString(":c:r")
                Assert.Equal("0", calculator.Text)
            End Using
        End Sub

#End Region

#Region "Numeric and currency values"

        <Fact>
        Public Sub UltraNumericEditor_ParsesTextAndKeepsToItsLimits()
            Dim numeric As New UltraNumericEditor()
            numeric.MinValue = 0
            numeric.MaxValue = 100
            numeric.Value = "12"
            Assert.Equal(12, numeric.Value)
            Assert.ThrowsAny(Of Exception)(Sub() numeric.Value = 101)
            Assert.Equal(12, numeric.Value)
        End Sub

        <Fact>
        Public Sub UltraNumericEditor_DoubleType_KeepsTheFraction()
            Dim numeric As New UltraNumericEditor()
            numeric.NumericType = NumericType.Double
            numeric.FormatProvider = CultureInfo.InvariantCulture
            numeric.Value = "2.5"
            Assert.Equal(2.5, numeric.Value)
        End Sub

        <Fact>
        Public Sub UltraCurrencyEditor_ValueOutsideItsLimits_IsRefused()
            Dim currency As New UltraCurrencyEditor()
            currency.MinValue = 0D
            currency.MaxValue = 1000D
            currency.Value = 999.99D
            Assert.ThrowsAny(Of Exception)(Sub() currency.Value = 1000.01D)
            Assert.Equal(999.99D, currency.Value)
        End Sub

#End Region

#Region "Check state, option set, calculator layout and font"

        <Fact>
        Public Sub UltraCheckEditor_ThreeStateMnemonic_CyclesThroughAllThreeStates()
            Dim check As New UltraCheckEditor()
            check.Text = "&Active"
            check.ThreeState = True
            check.UseMnemonics = True
            check.Bounds = New Rectangle(10, 10, 120, 22)
            Using form As Form = ShowOnForm(check)
                Dim mnemonic As Reflection.MethodInfo = GetType(Control).GetMethod("ProcessMnemonic", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                Dim states As New List(Of CheckState)()
                For i As Integer = 1 To 3
                    Assert.True(CBool(mnemonic.Invoke(check, New Object() {"a"c})))
                    states.Add(check.CheckState)
                Next
                Assert.Equal(New CheckState() {CheckState.Checked, CheckState.Indeterminate, CheckState.Unchecked}, states.ToArray())
            End Using
        End Sub

        <Fact>
        Public Sub UltraOptionSet_CheckedIndexSetBeforeItsItemsInInit_IsCheckedAtEndInit()
            ' The order of designer code: the index may come before the items are loaded.
            Dim options As New UltraOptionSet()
            options.BeginInit()
            options.CheckedIndex = 1
            options.Items.Add("a", "Alpha")
            options.Items.Add("b", "Beta")
            options.EndInit()
            Assert.Equal(1, options.CheckedIndex)
            Assert.Equal("b", options.Value)
        End Sub

        <Fact>
        Public Sub UltraCalculator_ResizedWithItsCustomButtons_ButtonsDoNotOverlap()
            ' With the custom buttons and without the memory buttons, at this width each column of
            ' buttons is widened by more than the spacing between columns.
            Dim calculator As New UltraCalculator()
            calculator.Bounds = New Rectangle(0, 0, 260, 240)
            Using form As Form = ShowOnForm(calculator)
                calculator.ShowMemoryButtons = False
                calculator.ShowCustomButtons = True
                calculator.Width = 205
                calculator.Refresh()
                Dim rects As List(Of Rectangle) = calculator.UIElement.ChildElements.OfType(Of CalculatorButtonUIElement)().Select(Function(b) b.Rect).ToList()
                Assert.True(rects.Count > 20)
                For i As Integer = 0 To rects.Count - 1
                    For j As Integer = i + 1 To rects.Count - 1
                        Assert.False(rects(i).IntersectsWith(rects(j)), String.Format("{0} overlaps {1}", rects(i), rects(j)))
                    Next
                Next
            End Using
        End Sub

        <Fact>
        Public Sub UltraCalculator_EachDefaultButtonsShortcut_PushesThatButton()
            Dim calculator As New UltraCalculator()
            calculator.Bounds = New Rectangle(0, 0, 260, 240)
            Using form As Form = ShowOnForm(calculator)
                calculator.ShowCustomButtons = True
                Dim pushed As CalculatorButton = Nothing
                AddHandler calculator.BeforeButtonClicked, Sub(s, e) pushed = e.Button
                Dim keyDown As Reflection.MethodInfo = GetType(UltraCalculator).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                For Each button As CalculatorButton In calculator.Buttons
                    pushed = Nothing
                    keyDown.Invoke(calculator, New Object() {New KeyEventArgs(button.KeyCode)})
                    Assert.True(button Is pushed, button.Text & " by " & button.KeyCode.ToString() & " pushed " & If(pushed Is Nothing, "nothing", pushed.Text))
                Next
            End Using
        End Sub

        <Fact>
        Public Sub UltraNumericEditor_SettingItsFont_RaisesFontChanged()
            Using numeric As New UltraNumericEditor()
                Dim changes As Integer = 0
                AddHandler numeric.FontChanged, Sub(s, e) changes += 1
                numeric.Font = New Font(numeric.Font.FontFamily, 14)
                Assert.Equal(1, changes)
            End Using
        End Sub

#End Region

#Region "Mask input and display"

        <Fact>
        Public Sub Mask_RefusesCharactersItsPlacesDoNotTake()
            Using masked As New UltraMaskedEdit()
                masked.InputMask = "###-LL"
                Dim refused As Integer = 0
                AddHandler masked.InvalidChar, Sub(s, e) refused += 1
                masked.Text = "12A-bc"
                Assert.True(refused > 0)
                Assert.Equal("12_-bc", masked.GetText(MaskMode.IncludeBoth))
            End Using
        End Sub

        <Fact>
        Public Sub Mask_ShowsPromptsForEmptyPlacesAndCasesLetters()
            Using masked As New UltraMaskedEdit()
                masked.InputMask = ">LL-###"
                masked.Text = "ab1"
                Assert.Equal("AB-1__", masked.GetText(MaskMode.IncludeBoth))
                Assert.Equal("AB-1", masked.GetText(MaskMode.IncludeLiterals).TrimEnd())
                Assert.Equal("AB1", masked.GetText(MaskMode.Raw))
            End Using
        End Sub

        <Fact>
        Public Sub Mask_NumberMask_GroupsDigitsAndFillsTheFraction()
            Using masked As New UltraMaskedEdit()
                masked.CultureInfo = CultureInfo.InvariantCulture
                masked.InputMask = "-nnn,nnn.nn"
                masked.Value = 1234.5D
                Assert.Equal("1,234.50", masked.GetText(MaskMode.IncludeLiterals))
                Assert.Equal("1234.50", masked.GetText(MaskMode.Raw))
            End Using
        End Sub

#End Region

        <Fact>
        Public Sub UltraMaskedEdit_AutoSensedValue_ReportsTheMaskOfTheValuesOwnType()
            Using masked As New UltraMaskedEdit()
                Dim masks As New List(Of String)()
                AddHandler masked.DataTypeChanged, Sub(s, e) masks.Add(e.InputMask)
                ' A byte senses as an integer, but has no sign: the mask reported is the byte's, without the sign place.
                masked.Value = CByte(7)
                Assert.Equal(New String() {"nnnnnnnnn"}, masks.ToArray())
            End Using
        End Sub

    End Class

End Namespace
