' Tests of the other vendor's editors in the control suite (003): the simple button and progress bar, the tab
' page on its tab control, and GenuineChannels' sync socket stream over a loopback socket.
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
                Assert.Equal("Hello over GenuineTcp (21 sent, 21 received)", form.Controls("ChannelStatus").Text)
            End Using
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
