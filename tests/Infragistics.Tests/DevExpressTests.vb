' Tests of the other vendor's editors in the control suite (Infragistics): one short test a control, the rules the
' editors rest on (calculator arithmetic, MRU list order, date and time parsing, mask box input), and
' GenuineChannels' sync socket stream over a loopback socket.
Imports System.ComponentModel
Imports System.Linq
Imports System.Net
Imports System.Net.Sockets
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab
Imports Valvovik.GenuineChannels.Connection

Namespace InfragisticsTests

    Public Class DevExpressTests

        <Fact>
        Public Sub ExampleForm_ShowsTheTabPagesAndSendsOverTheChannel()
            Using form As Form = InfragisticsExample.DevExpressExample.BuildForm()
                form.Show()
                Application.DoEvents()
                Assert.Equal("Selected Channels after General", form.Controls("TabStatus").Text)
                Assert.Equal(10, CType(form.Controls("Progress"), ProgressBarControl).Position)
                Assert.Equal("20%", form.Controls("Progress").Text)
                Assert.Equal(CheckState.Indeterminate, CType(form.Controls("Check"), CheckEdit).CheckState)
                Assert.True(CType(form.Controls("RadioTwo"), CheckEdit).Checked)
                Assert.Equal(New Size(60, 30), CType(form.Controls("Picture"), PictureEdit).Image.Size)
                Assert.Equal("Cherry", CType(form.Controls("List"), ListBoxControl).SelectedItem)
                Assert.Equal("Header, Footer, Lines", form.Controls("CheckedStatus").Text)
                Dim navigator As DataNavigator = CType(form.Controls("Navigator"), DataNavigator)
                Assert.Equal("South", navigator.BindingContext(navigator.DataSource).Current)
                Assert.Equal("Banana", CType(form.Controls("Combo"), ComboBoxEdit).EditValue)
                Assert.Equal("delta", CType(form.Controls("Mru"), MRUEdit).EditValue)
                Assert.Equal(New TimeSpan(10, 45, 0), CType(form.Controls("Time"), TimeEdit).Time.TimeOfDay)
                Assert.Equal(30D, CType(form.Controls("Calc"), CalcEdit).Value)
                Assert.Equal(Color.SteelBlue, CType(form.Controls("Color"), ColorEdit).Color)
                Assert.Equal(New DateTime(2026, 12, 15), CType(form.Controls("Date"), DateEdit).DateTime)
                Dim containerEdit As PopupContainerEdit = CType(form.Controls("ContainerEdit"), PopupContainerEdit)
                Assert.True(containerEdit.IsPopupOpen)
                Assert.Same(containerEdit, containerEdit.Properties.PopupControl.OwnerEdit)
                Assert.Equal("Hello over GenuineTcp (21 sent, 21 received)", form.Controls("ChannelStatus").Text)
                Dim printing As DevExpress.XtraTreeList.Frames.TreeListPrinting = CType(form.Controls("TreeListPrinting"), DevExpress.XtraTreeList.Frames.TreeListPrinting)
                Assert.Equal(DevExpress.XtraTreeList.PrintOptionsFlags.PrintPageHeader Or DevExpress.XtraTreeList.PrintOptionsFlags.PrintHorzLines Or DevExpress.XtraTreeList.PrintOptionsFlags.PrintVertLines, printing.InitInfo.EditingTreeList.PrintOptions)
            End Using
        End Sub

        <Fact>
        Public Sub ExampleForm_ClosesWithoutAnException_AfterItsFirstTabIsClicked()
            Dim form As Form = InfragisticsExample.DevExpressExample.BuildForm()
            form.Show()
            Application.DoEvents()
            Dim tabs As XtraTabControl = Nothing
            For Each c As Control In form.Controls
                If TypeOf c Is XtraTabControl Then tabs = CType(c, XtraTabControl)
            Next
            MiscControlsTests.SendMouse(tabs, "OnMouseDown", 5, 5)
            Assert.Equal("Selected General after Channels", form.Controls("TabStatus").Text)
            ' Closing removes the pages one by one; the selection moves off each page that goes.
            form.Close()
            Assert.True(form.IsDisposed)
        End Sub

        <Fact>
        Public Sub ProgressBarControl_Position_StaysWithinMinimumAndMaximum()
            Dim progress As New ProgressBarControl()
            progress.Properties.Minimum = 10
            progress.Properties.Maximum = 40
            progress.Position = 55
            Assert.Equal(40, progress.Position)
            progress.Decrement(100)
            Assert.Equal(10, progress.Position)
            ' Raising the minimum above the position moves the position up to it.
            progress.Properties.Minimum = 25
            Assert.Equal(25, progress.Position)
        End Sub

        <Fact>
        Public Sub ProgressBarControl_ShowsThePartOfItsRange_WhenTheRangeStartsAboveZero()
            Dim progress As New ProgressBarControl()
            progress.Properties.ShowTitle = True
            progress.Properties.Maximum = 200
            progress.Properties.Minimum = 100
            progress.Position = 150
            Assert.Equal("50%", progress.Text)
        End Sub

        <Fact>
        Public Sub SimpleButton_Click_NeedsTheReleaseOverTheButton()
            Dim button As New SimpleButton()
            button.Bounds = New Rectangle(0, 0, 80, 24)
            Dim clicks As Integer = 0
            AddHandler button.Click, Sub(s, e) clicks += 1
            Using form As New Form()
                form.Controls.Add(button)
                form.Show()
                Application.DoEvents()
                MiscControlsTests.SendMouse(button, "OnMouseDown", 10, 10)
                MiscControlsTests.SendMouse(button, "OnMouseUp", 10, 10)
                Assert.Equal(1, clicks)
                ' A press released outside the button is no click.
                MiscControlsTests.SendMouse(button, "OnMouseDown", 10, 10)
                MiscControlsTests.SendMouse(button, "OnMouseUp", 200, 10)
                Assert.Equal(1, clicks)
            End Using
        End Sub

        <Fact>
        Public Sub CheckEdit_ClickTogglesAndARadioClearsItsGroup()
            Dim first As New CheckEdit()
            Dim second As New CheckEdit()
            first.Properties.RadioGroupIndex = 3
            second.Properties.RadioGroupIndex = 3
            first.Bounds = New Rectangle(0, 0, 100, 20)
            second.Bounds = New Rectangle(0, 30, 100, 20)
            Dim changes As Integer = 0
            AddHandler first.CheckedChanged, Sub(s, e) changes += 1
            Using form As New Form()
                form.Controls.AddRange(New Control() {first, second})
                form.Show()
                Application.DoEvents()
                MiscControlsTests.SendMouse(first, "OnMouseDown", 5, 5)
                MiscControlsTests.SendMouse(first, "OnMouseUp", 5, 5)
                Assert.True(first.Checked)
                ' Checking the other radio of the group unchecks the first; a radio click never unchecks.
                second.Checked = True
                Assert.False(first.Checked)
                MiscControlsTests.SendMouse(second, "OnMouseDown", 5, 5)
                MiscControlsTests.SendMouse(second, "OnMouseUp", 5, 5)
                Assert.True(second.Checked)
                Assert.Equal(2, changes)
            End Using
            ' A plain check box goes checked, then grayed only when allowed, then unchecked.
            Dim check As New CheckEdit()
            check.Toggle()
            check.Toggle()
            Assert.Equal(CheckState.Unchecked, check.CheckState)
            check.Properties.AllowGrayed = True
            check.Toggle()
            check.Toggle()
            Assert.Equal(CheckState.Indeterminate, check.CheckState)
            Assert.Null(check.EditValue)
        End Sub

        <Fact>
        Public Sub PictureEdit_MenuDelete_ClearsThePicture()
            Dim picture As New PictureEdit()
            picture.Image = New Bitmap(8, 8)
            Dim menu As Object = GetType(PictureEdit).GetProperty("Menu", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(picture, Nothing)
            Dim strip As ContextMenuStrip = DevExpress.Utils.Menu.MenuManagerHelper.StandardEx.CreateStrip(CType(menu, DevExpress.Utils.Menu.DXPopupMenu))
            ' Cut, Copy, Paste, Delete, then Load and Save after a separator; Delete is enabled while there is a picture.
            Assert.Equal(7, strip.Items.Count)
            Assert.True(strip.Items(3).Enabled)
            strip.Items(3).PerformClick()
            Assert.Null(picture.EditValue)
            strip = DevExpress.Utils.Menu.MenuManagerHelper.StandardEx.CreateStrip(CType(menu, DevExpress.Utils.Menu.DXPopupMenu))
            Assert.False(strip.Items(3).Enabled)
        End Sub

        <Fact>
        Public Sub ListBoxControl_ClickSelects_AndMultiSimpleClicksToggle()
            Dim list As New ListBoxControl()
            list.Bounds = New Rectangle(0, 0, 120, 200)
            list.Items.AddRange(New Object() {"a", "b", "c", "d"})
            Dim changes As Integer = 0
            AddHandler list.SelectedIndexChanged, Sub(s, e) changes += 1
            Using form As New Form()
                form.Controls.Add(list)
                form.Show()
                Application.DoEvents()
                Dim y As Integer = list.ItemHeight * 2 + list.ItemHeight \ 2 + 2
                MiscControlsTests.SendMouse(list, "OnMouseDown", 10, y)
                MiscControlsTests.SendMouse(list, "OnMouseUp", 10, y)
                Assert.Equal(2, list.SelectedIndex)
                Assert.Equal(1, changes)
                ' With MultiSimple each click adds or removes its item.
                list.SelectionMode = SelectionMode.MultiSimple
                MiscControlsTests.SendMouse(list, "OnMouseDown", 10, 3)
                MiscControlsTests.SendMouse(list, "OnMouseDown", 10, y)
                Assert.Equal(New Integer() {0}, list.SelectedIndices.Cast(Of Integer)().ToArray())
            End Using
        End Sub

        <Fact>
        Public Sub CheckedListBoxControl_ClickOnTheMarkTogglesTheItem()
            Dim list As New CheckedListBoxControl()
            list.Bounds = New Rectangle(0, 0, 120, 200)
            list.Items.Add(New DevExpress.XtraEditors.Controls.CheckedListBoxItem("one"))
            list.Items.Add(New DevExpress.XtraEditors.Controls.CheckedListBoxItem("two"))
            ' A handler may refuse a change.
            AddHandler list.ItemChecking, Sub(s, e) e.Cancel = (e.Index = 0 AndAlso e.NewValue = CheckState.Unchecked)
            Using form As New Form()
                form.Controls.Add(list)
                form.Show()
                Application.DoEvents()
                Dim y As Integer = list.ItemHeight \ 2 + 2
                MiscControlsTests.SendMouse(list, "OnMouseDown", 6, y)
                Assert.True(list.GetItemChecked(0))
                ' A click on the text selects without checking, unless CheckOnClick.
                MiscControlsTests.SendMouse(list, "OnMouseDown", 80, y + list.ItemHeight)
                Assert.False(list.GetItemChecked(1))
                list.CheckOnClick = True
                MiscControlsTests.SendMouse(list, "OnMouseDown", 80, y + list.ItemHeight)
                Assert.True(list.GetItemChecked(1))
                MiscControlsTests.SendMouse(list, "OnMouseDown", 6, y)
                Assert.True(list.GetItemChecked(0))
                Assert.Equal(2, list.CheckedIndices.Count)
            End Using
        End Sub

        <Fact>
        Public Sub DataNavigator_ButtonsFollowTheCurrencyManager()
            Dim records As New List(Of String)(New String() {"a", "b", "c"})
            Dim navigator As New DataNavigator()
            Using form As New Form()
                form.Controls.Add(navigator)
                navigator.DataSource = records
                form.Show()
                Application.DoEvents()
                Dim manager As CurrencyManager = CType(form.BindingContext(records), CurrencyManager)
                Assert.False(navigator.Buttons.First.DefaultEnabled)
                navigator.DoButtonClick(navigator.Buttons.Last)
                Assert.Equal(2, manager.Position)
                Assert.False(navigator.Buttons.Next.DefaultEnabled)
                ' A position set elsewhere is followed by the buttons.
                manager.Position = 1
                Assert.True(navigator.Buttons.Next.DefaultEnabled)
                navigator.DoButtonClick(navigator.Buttons.Prev)
                Assert.Equal(0, manager.Position)
            End Using
        End Sub

        <Fact>
        Public Sub MaskBox_TypedCharactersFillTheMaskAndSkipItsLiterals()
            Dim box As New DevExpress.XtraEditors.Mask.MaskBox()
            Using form As New Form()
                form.Controls.Add(box)
                form.Show()
                Application.DoEvents()
                box.MaskData.MaskType = DevExpress.XtraEditors.Controls.MaskType.Simple
                box.MaskData.EditMask = "\d\d-\d\d"
                Assert.Equal("__-__", box.Text)
                For Each c As Char In "1x234"
                    box.RaiseInputChar(c)
                Next
                ' The letter is refused; the digits fill the positions, passing over the literal.
                Assert.Equal("12-34", box.Text)
                Assert.Equal("12-34", box.EditValue)
                ' Without SaveLiteral the value leaves the literal out; a set value is fitted into the mask.
                box.MaskData.SaveLiteral = False
                box.EditValue = "9876"
                Assert.Equal("98-76", box.Text)
                ' Delete clears the selected position in place.
                box.SelectionStart = 3
                box.SelectionLength = 1
                GetType(DevExpress.XtraEditors.Mask.MaskBox).GetMethod("IsInputKey", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(box, New Object() {Keys.Delete})
                Assert.Equal("98-_6", box.Text)
            End Using
        End Sub

        <Fact>
        Public Sub MRUEdit_KeepsTheNewestFirst_DropsTheOldest_AndSkipsRepeats()
            Dim mru As New MRUEdit()
            mru.Properties.MaxItemCount = 3
            AddHandler mru.AddingMRUItem, Sub(s, e) e.Cancel = (CStr(e.Item) = "secret")
            For Each entry As String In New String() {"one", "two", "three", "two", "secret", "four"}
                mru.Properties.Items.Add(entry)
            Next
            Assert.Equal(New Object() {"four", "three", "two"}, mru.Properties.Items.Cast(Of Object)().ToArray())
            ' A value validated in the editor joins the list; a smaller limit trims the oldest.
            mru.EditValue = "five"
            GetType(MRUEdit).GetMethod("OnValidating", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(mru, New Object() {New System.ComponentModel.CancelEventArgs()})
            Assert.Equal("five", mru.Properties.Items(0))
            mru.Properties.MaxItemCount = 2
            Assert.Equal(New Object() {"five", "four"}, mru.Properties.Items.Cast(Of Object)().ToArray())
        End Sub

        <Fact>
        Public Sub ComboBoxEdit_TypingFindsAnItem_AndArrowsScroll()
            Dim combo As New ComboBoxEdit()
            combo.Properties.Items.AddRange(New Object() {"Apple", "Banana", "Cherry"})
            Dim changes As Integer = 0
            AddHandler combo.SelectedIndexChanged, Sub(s, e) changes += 1
            Using form As New Form()
                form.Controls.Add(combo)
                form.Show()
                Application.DoEvents()
                GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(combo, New Object() {New KeyPressEventArgs("b"c)})
                Assert.Equal("Banana", combo.EditValue)
                Dim keyDown As Reflection.MethodInfo = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                keyDown.Invoke(combo, New Object() {New KeyEventArgs(Keys.Down)})
                keyDown.Invoke(combo, New Object() {New KeyEventArgs(Keys.Down)})
                ' Scrolling stops at the last item.
                Assert.Equal(2, combo.SelectedIndex)
                Assert.Equal(2, changes)
                ' The popup list takes the current item; choosing another there and closing takes it.
                combo.ShowPopup()
                Assert.True(combo.IsPopupOpen)
                Dim popup As DevExpress.XtraEditors.Popup.PopupListBoxForm = CType(GetType(ComboBoxEdit).GetProperty("PopupForm", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.DeclaredOnly).GetValue(combo, Nothing), DevExpress.XtraEditors.Popup.PopupListBoxForm)
                Assert.Equal(2, popup.SelectedItemIndex)
                popup.SelectedItemIndex = 0
                combo.ClosePopup()
                Assert.Equal("Apple", combo.EditValue)
            End Using
        End Sub

        <Fact>
        Public Sub ComboBoxEdit_Items_NoLongerHoldTheRemovedLastItem()
            Dim combo As New ComboBoxEdit()
            combo.Properties.Items.AddRange(New Object() {"Apple", "Banana", "Cherry"})
            combo.Properties.Items.Remove("Cherry")
            Assert.Equal(-1, combo.Properties.Items.IndexOf("Cherry"))
            Assert.False(combo.Properties.Items.Contains("Cherry"))
        End Sub

        <Fact>
        Public Sub TimeEdit_TypedDigitsAndSpinStepTheSelectedPart_WithinTheDay()
            Dim edit As New TimeEdit()
            edit.Properties.HourFormat = DevExpress.XtraEditors.Controls.HourFormat.Hour24
            edit.Time = DateTime.Today.AddHours(10).AddMinutes(45)
            Using form As New Form()
                form.Controls.Add(edit)
                form.Show()
                edit.Focus()
                Application.DoEvents()
                Dim sep As String = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator
                Assert.Equal("10" & sep & "45" & sep & "00", edit.Text)
                ' A digit overwrites the selected hour digit; the spin then steps the hours.
                GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(edit, New Object() {New KeyPressEventArgs("2"c)})
                Assert.Equal(New TimeSpan(20, 45, 0), edit.Time.TimeOfDay)
                Dim keyDown As Reflection.MethodInfo = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                For i As Integer = 1 To 4
                    keyDown.Invoke(edit, New Object() {New KeyEventArgs(Keys.Control Or Keys.Up)})
                Next
                ' A step past midnight is dropped.
                Assert.Equal(New TimeSpan(23, 45, 0), edit.Time.TimeOfDay)
                Assert.Equal(DateTime.Today, edit.Time.Date)
            End Using
            ' The mask's format follows the hour and time formats, and a text in it reads back as that time.
            Dim item As New DevExpress.XtraEditors.Repository.RepositoryItemTimeEdit()
            item.HourFormat = DevExpress.XtraEditors.Controls.HourFormat.Hour12
            item.TimeFormat = DevExpress.XtraEditors.Controls.TimeFormat.HourMin
            Assert.Equal("hh" & Globalization.CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator & "mm tt", item.TimeMask.FormatString)
            Assert.Equal(DevExpress.XtraEditors.Controls.TimeSelectionType.HourDesignator, item.TimeMask.GetTimeCursorInfoByPos(7).SelectionType)
        End Sub

        <Fact>
        Public Sub CalcEdit_PopupCalculatesAsTyped_AndEnterTakesTheResult()
            Dim calc As New CalcEdit()
            calc.Value = 12D
            Using form As New Form()
                form.Controls.Add(calc)
                form.Show()
                Application.DoEvents()
                Dim keyPress As Reflection.MethodInfo = GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                Dim keyDown As Reflection.MethodInfo = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                Dim type As Action(Of String) = Sub(keys As String)
                                                    For Each c As Char In keys
                                                        keyPress.Invoke(calc, New Object() {New KeyPressEventArgs(c)})
                                                    Next
                                                End Sub
                ' Each operator acts on the result so far: (12 + 3) * 2.
                calc.ShowPopup()
                type("+3*2")
                keyDown.Invoke(calc, New Object() {New KeyEventArgs(Keys.Enter)})
                Assert.False(calc.IsPopupOpen)
                Assert.Equal(30D, calc.Value)
                ' Dividing by zero is an error; Escape leaves the value as it was.
                calc.ShowPopup()
                type("/0=")
                Assert.Equal(DevExpress.XtraEditors.Controls.Localizer.Active.GetLocalizedString(DevExpress.XtraEditors.Controls.StringId.CalcError), calc.Text)
                keyDown.Invoke(calc, New Object() {New KeyEventArgs(Keys.Escape)})
                Assert.Equal(30D, calc.Value)
                ' The square root of 81, then the percentage of 50 it is: 9 - 50% of 9.
                calc.ShowPopup()
                type("81@-50%=")
                keyDown.Invoke(calc, New Object() {New KeyEventArgs(Keys.Enter)})
                Assert.Equal(4.5D, calc.Value)
            End Using
        End Sub

        <Fact>
        Public Sub PopupBaseForm_FillsItsContentInTheEditorsStyle_NotInItsBorderStyle()
            Dim calc As New CalcEdit()
            calc.Properties.Style.BackColor = Color.Red
            calc.Properties.StyleBorder.BackColor = Color.Blue
            Using popup As New DevExpress.XtraEditors.Popup.PopupBaseForm(calc), bmp As New Bitmap(60, 40), g As Graphics = Graphics.FromImage(bmp)
                Dim viewInfo As New DevExpress.XtraEditors.Popup.PopupBaseFormViewInfo(popup)
                Dim bounds As New Rectangle(0, 0, 60, 40)
                viewInfo.CalcViewInfo(g, bounds)
                Using cache As New DevExpress.Utils.Drawing.GraphicsCache(g)
                    Call New DevExpress.XtraEditors.Popup.PopupBaseFormPainter().Draw(New DevExpress.XtraEditors.Popup.PopupFormGraphicsInfoArgs(viewInfo, cache, bounds))
                End Using
                Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(30, 20).ToArgb())
            End Using
        End Sub

        <Fact>
        Public Sub PopupContainerControl_ShowsOnlyInItsEditorsPopup()
            Dim container As New PopupContainerControl()
            container.Size = New Size(100, 50)
            Dim edit As New PopupContainerEdit()
            edit.Properties.PopupControl = container
            Using form As New Form()
                form.Controls.AddRange(New Control() {container, edit})
                form.Show()
                Application.DoEvents()
                ' Made visible from outside, the control stays hidden.
                container.Visible = True
                Assert.False(container.Visible)
                Assert.Same(edit.Properties, container.PopupContainerProperties)
                edit.ShowPopup()
                Assert.True(container.Visible)
                Assert.Same(edit, container.OwnerEdit)
                edit.ClosePopup()
                Assert.False(container.Visible)
                Assert.Null(container.OwnerEdit)
                Assert.Same(form, container.Parent)
                ' Taken by another item, the control leaves the first.
                Dim other As New DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit()
                other.PopupControl = container
                Assert.Null(edit.Properties.PopupControl)
            End Using
        End Sub

        <Fact>
        Public Sub ColorEdit_PopupOpensOnTheColorsPage_AndEnterTakesTheChosenColor()
            Dim edit As New ColorEdit()
            edit.Color = Color.Red
            Using form As New Form()
                form.Controls.Add(edit)
                form.Show()
                Application.DoEvents()
                edit.ShowPopup()
                Dim popup As DevExpress.XtraEditors.Popup.PopupColorEditForm = CType(GetType(DevExpress.XtraEditors.PopupBaseEdit).GetProperty("PopupForm", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(edit, Nothing), DevExpress.XtraEditors.Popup.PopupColorEditForm)
                ' Red is a web color: the web page opens on it; the next one down is entered.
                Assert.Equal(1, popup.TabControl.SelectedTabPageIndex)
                Dim keyDown As Reflection.MethodInfo = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                keyDown.Invoke(edit, New Object() {New KeyEventArgs(Keys.Down)})
                keyDown.Invoke(edit, New Object() {New KeyEventArgs(Keys.Enter)})
                Assert.False(edit.IsPopupOpen)
                Assert.Equal(Color.RosyBrown.ToArgb(), edit.Color.ToArgb())
                ' A color of no list opens the custom cells; the editor shows it as its ARGB number.
                edit.Color = Color.FromArgb(255, 1, 2, 3)
                edit.ShowPopup()
                Assert.Equal(0, popup.TabControl.SelectedTabPageIndex)
                edit.CancelPopup()
                Assert.Equal(Color.FromArgb(255, 1, 2, 3).ToArgb().ToString(), edit.Text)
            End Using
        End Sub

        <Fact>
        Public Sub ColorEdit_ShowsTheColorThatAFormatHandlerMakesOfANumber()
            Dim item As New DevExpress.XtraEditors.Repository.RepositoryItemColorEdit()
            AddHandler item.FormatEditValue, Sub(s, e)
                                                 If TypeOf e.Value Is Integer Then
                                                     e.Value = Color.FromArgb(CInt(e.Value))
                                                     e.Handled = True
                                                 End If
                                             End Sub
            Dim argb As Integer = Color.SteelBlue.ToArgb()
            Assert.Equal(item.GetDisplayText(Color.FromArgb(argb)), item.GetDisplayText(argb))
        End Sub

        <Fact>
        Public Sub DateEdit_TypedTextIsParsedOnLeaving_AndDateOnErrorDecidesBadText()
            Dim edit As New DateEdit()
            Dim start As New DateTime(2024, 3, 5)
            edit.DateTime = start
            Using form As New Form()
                form.Controls.Add(edit)
                form.Show()
                Application.DoEvents()
                Dim validate As Action(Of String) = Sub(text As String)
                                                        edit.MaskBox.Text = text
                                                        GetType(Control).GetMethod("OnValidating", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(edit, New Object() {New CancelEventArgs()})
                                                    End Sub
                validate(New DateTime(2025, 1, 2).ToString())
                Assert.Equal(New DateTime(2025, 1, 2), edit.EditValue)
                ' Text that is no date: the old value stays (Undo), or today comes in.
                validate("no date")
                Assert.Equal(New DateTime(2025, 1, 2), edit.EditValue)
                edit.Properties.DateOnError = DevExpress.XtraEditors.Controls.DateOnError.Today
                validate("still no date")
                Assert.Equal(DateTime.Today, edit.EditValue)
                ' Empty text is the null date.
                validate("")
                Assert.Null(edit.EditValue)
                ' Choosing a day in the popup calendar closes it with that date.
                edit.DateTime = start
                edit.ShowPopup()
                Dim popup As DevExpress.XtraEditors.Popup.PopupDateEditForm = CType(GetType(DevExpress.XtraEditors.PopupBaseEdit).GetProperty("PopupForm", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(edit, Nothing), DevExpress.XtraEditors.Popup.PopupDateEditForm)
                Assert.Equal(start, popup.Calendar.SelectionStart)
                popup.SelectDate(start.AddDays(1))
                Assert.False(edit.IsPopupOpen)
                Assert.Equal(start.AddDays(1), edit.DateTime)
            End Using
        End Sub

        <Fact>
        Public Sub XtraTabPage_Changes_ReachItsTabControl()
            Dim tabs As New XtraTabControl()
            tabs.Size = New Size(300, 200)
            Dim first As New XtraTabPage()
            Dim second As New XtraTabPage()
            tabs.TabPages.Add(first)
            tabs.TabPages.Add(second)
            tabs.SelectedTabPage = second
            Assert.Same(tabs, second.TabControl)
            Assert.True(second.Visible)
            Assert.False(first.Visible)
            ' A negative image index is kept as -1.
            second.ImageIndex = -5
            Assert.Equal(-1, second.ImageIndex)
            ' Disposing a page takes it off its control's pages.
            second.Dispose()
            Assert.Equal(1, tabs.TabPages.Count)
            Assert.Same(first, tabs.SelectedTabPage)
        End Sub

        <Fact>
        Public Sub LookUpDataFilter_AutoFilterKeepsTheRecordsStartingWithThePrefix()
            Dim table As New System.Data.DataTable()
            table.Columns.Add("Name", GetType(String))
            For Each name As String In New String() {"Apple", "Banana", "blueberry", "Cherry"}
                table.Rows.Add(name)
            Next
            Dim item As New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
            item.DataSource = table
            item.DisplayMember = "Name"
            item.SearchMode = DevExpress.XtraEditors.Controls.SearchMode.AutoFilter
            Dim filter As New DevExpress.XtraEditors.ListControls.LookUpDataFilter(item)
            ' Matching ignores case: "B" keeps Banana and blueberry, and rows map back to their records.
            filter.FilterPrefix = "B"
            Assert.Equal(2, filter.RowCount)
            Assert.Equal(2, filter.GetRecordIndex(1))
            filter.FilterPrefix = "bl"
            Assert.Equal(1, filter.RowCount)
            Assert.Equal(2, filter.GetRecordIndex(0))
            ' An empty prefix removes the filter.
            filter.FilterPrefix = ""
            Assert.Equal(4, filter.RowCount)
        End Sub

        <Fact>
        Public Sub ImageComboBoxEdit_HoldsTheItemsValue_AndFindsTheItemByIt()
            Using edit As New ImageComboBoxEdit()
                Dim red As New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Red", 1, 0)
                Dim green As New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Green", 2, 1)
                edit.Properties.Items.Add(red)
                edit.Properties.Items.Add(green)
                ' An item given as the value is replaced by the value it stands for.
                edit.EditValue = green
                Assert.Equal(2, edit.EditValue)
                Assert.Same(green, edit.SelectedItem)
                edit.SelectedItem = red
                Assert.Equal(1, edit.EditValue)
                edit.SelectedItem = Nothing
                Assert.Null(edit.EditValue)
            End Using
        End Sub

        <Fact>
        Public Sub RepositoryItemTextEdit_Assign_TakesValidateOnEnterKey()
            Dim source As New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
            source.ValidateOnEnterKey = True
            Dim copy As New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
            copy.Assign(source)
            Assert.True(copy.ValidateOnEnterKey)
        End Sub

        <Fact>
        Public Sub EditorClassInfoCollection_FindsAnEditorRegisteredAgain_AfterRemoveOrClear()
            Dim editors As New DevExpress.XtraEditors.Registrator.EditorClassInfoCollection()
            Dim info As New DevExpress.XtraEditors.Registrator.EditorClassInfo("TextEdit", GetType(TextEdit), GetType(DevExpress.XtraEditors.Repository.RepositoryItemTextEdit), GetType(DevExpress.XtraEditors.ViewInfo.TextEditViewInfo), GetType(DevExpress.XtraEditors.Drawing.TextEditPainter))
            editors.Add(info)
            editors.Remove(info)
            editors.Add(info)
            Assert.Same(info, editors("TextEdit"))
            editors.Clear()
            editors.Add(info)
            Assert.Same(info, editors("TextEdit"))
        End Sub

        <Fact>
        Public Sub SyncSocketStream_WritesAndReadsAMessageOverLoopback()
            Dim listener As New TcpListener(IPAddress.Loopback, 0)
            listener.Start()
            Try
                Dim manager As New ConnectionManager()
                Using client As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                    client.Connect(CType(listener.LocalEndpoint, IPEndPoint))
                    Using server As Socket = listener.AcceptSocket()
                        Dim writer As IO.Stream = InfragisticsExample.DevExpressExample.NewSyncSocketStream(client, manager)
                        Dim reader As IO.Stream = InfragisticsExample.DevExpressExample.NewSyncSocketStream(server, manager)
                        Dim message(99999) As Byte
                        For i As Integer = 0 To message.Length - 1
                            message(i) = CByte(i Mod 251)
                        Next
                        writer.Write(message, 0, message.Length)
                        client.Shutdown(SocketShutdown.Send)
                        Dim received As New IO.MemoryStream()
                        Dim buffer(4095) As Byte
                        Do
                            Dim n As Integer = reader.Read(buffer, 0, buffer.Length)
                            If n = 0 Then Exit Do
                            received.Write(buffer, 0, n)
                        Loop
                        Assert.Equal(message, received.ToArray())
                        Assert.Equal(100000L, manager.BytesSent)
                        Assert.Equal(100000L, manager.BytesReceived)
                        ' The stream cannot seek nor tell its length.
                        Assert.False(reader.CanSeek)
                        Assert.Throws(Of NotSupportedException)(Function() reader.Length)
                    End Using
                End Using
            Finally
                listener.Stop()
            End Try
        End Sub

    End Class

End Namespace
