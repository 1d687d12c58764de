' Example of the other vendor's editors in the control suite (Infragistics): the simple button driving the progress bar,
' check and radio editors, a picture editor, list and checked list boxes, a data navigator, the combo, MRU, time,
' calculator, color, date and popup container editors, the tab page on its tab control, the tree list print
' designer frame, and the GenuineChannels sync socket stream sending a line over a loopback connection.
' Run: xvfb-run -a mono bin/Debug/net48/Infragistics.Example.exe DevExpress [--close]
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab
Imports Valvovik.GenuineChannels.Connection

Namespace InfragisticsExample

    Public Module DevExpressExample

        Public Function BuildForm() As Form
            Dim form As New Form()
            form.Text = "DevExpress editors"
            form.ClientSize = New Size(1210, 420)

            ' Each click of the button steps the progress bar, which shows its position as a percentage.
            Dim progress As New ProgressBarControl()
            progress.Name = "Progress"
            progress.Location = New Point(420, 10)
            progress.Size = New Size(200, 22)
            progress.Properties.Maximum = 50
            progress.Properties.Step = 5
            progress.Properties.ShowTitle = True
            form.Controls.Add(progress)
            Dim stepButton As New SimpleButton()
            stepButton.Name = "StepButton"
            stepButton.Text = "&Step"
            stepButton.Location = New Point(420, 40)
            AddHandler stepButton.Click, Sub(s, e) progress.PerformStep()
            form.Controls.Add(stepButton)
            ' Once shown, the button is clicked twice (a button clicks only when it can be selected).
            AddHandler form.Shown, Sub(s, e)
                                       stepButton.PerformClick()
                                       stepButton.PerformClick()
                                   End Sub

            ' Two radio-style check editors of one group and a check box that can be grayed.
            Dim top As Integer = 70
            For Each caption As String In New String() {"Radio one", "Radio two"}
                Dim radio As New CheckEdit()
                radio.Name = caption.Replace(" ", "")
                radio.Text = caption
                radio.Properties.RadioGroupIndex = 1
                radio.Location = New Point(420, top)
                radio.Size = New Size(200, 20)
                form.Controls.Add(radio)
                top += 24
            Next
            Dim check As New CheckEdit()
            check.Name = "Check"
            check.Text = "Check (grayed allowed)"
            check.Properties.AllowGrayed = True
            check.Location = New Point(420, top)
            check.Size = New Size(200, 20)
            form.Controls.Add(check)
            CType(form.Controls("RadioTwo"), CheckEdit).Checked = True
            check.Toggle()
            check.Toggle()

            ' A picture editor holding a picture stored as bytes, zoomed into its area.
            Dim picture As New PictureEdit()
            picture.Name = "Picture"
            picture.Location = New Point(420, top + 30)
            picture.Size = New Size(120, 90)
            picture.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
            Using bmp As New Bitmap(60, 30)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.SteelBlue)
                    g.FillEllipse(Brushes.Gold, 5, 5, 50, 20)
                End Using
                picture.EditValue = DevExpress.XtraEditors.Controls.ByteImageConverter.ToByteArray(bmp, Imaging.ImageFormat.Png)
            End Using
            form.Controls.Add(picture)

            ' A sorted list box, and a checked list box whose checked items are listed under it.
            Dim list As New ListBoxControl()
            list.Name = "List"
            list.Location = New Point(10, 280)
            list.Size = New Size(150, 100)
            list.SortOrder = SortOrder.Ascending
            list.Items.AddRange(New Object() {"Pear", "Apple", "Plum", "Cherry"})
            form.Controls.Add(list)
            list.SelectedIndex = 1
            Dim checkedList As New CheckedListBoxControl()
            checkedList.Name = "CheckedList"
            checkedList.Location = New Point(170, 280)
            checkedList.Size = New Size(150, 100)
            For Each caption As String In New String() {"Header", "Footer", "Lines"}
                checkedList.Items.Add(New DevExpress.XtraEditors.Controls.CheckedListBoxItem(caption, caption <> "Footer"))
            Next
            Dim checkedStatus As New Label()
            checkedStatus.Name = "CheckedStatus"
            checkedStatus.Location = New Point(330, 280)
            checkedStatus.AutoSize = True
            AddHandler checkedList.ItemCheck, Sub(s, e)
                                                  Dim names As New List(Of String)()
                                                  For Each value As Object In checkedList.CheckedItems
                                                      names.Add(value.ToString())
                                                  Next
                                                  checkedStatus.Text = String.Join(", ", names.ToArray())
                                              End Sub
            form.Controls.Add(checkedList)
            form.Controls.Add(checkedStatus)
            checkedList.SetItemChecked(1, True)

            ' A data navigator over a list of records, moved to the third record by its Next button.
            Dim records As New List(Of String)(New String() {"North", "East", "South", "West", "Centre"})
            Dim navigator As New DataNavigator()
            navigator.Name = "Navigator"
            navigator.Location = New Point(10, 390)
            navigator.Size = New Size(420, 24)
            navigator.DataSource = records
            form.Controls.Add(navigator)
            AddHandler form.Shown, Sub(s, e)
                                       navigator.DoButtonClick(navigator.Buttons.Next)
                                       navigator.DoButtonClick(navigator.Buttons.Next)
                                   End Sub

            ' A combo box of fruits, and an MRU editor that keeps the last three values entered.
            Dim combo As New ComboBoxEdit()
            combo.Name = "Combo"
            combo.Location = New Point(440, 390)
            combo.Size = New Size(150, 22)
            combo.Properties.Items.AddRange(New Object() {"Apple", "Banana", "Cherry"})
            combo.SelectedIndex = 1
            form.Controls.Add(combo)
            Dim mru As New MRUEdit()
            mru.Name = "Mru"
            mru.Location = New Point(440, 360)
            mru.Size = New Size(150, 22)
            mru.Properties.MaxItemCount = 3
            For Each entry As String In New String() {"alpha", "beta", "gamma", "beta", "delta"}
                mru.Properties.Items.Add(entry)
            Next
            mru.SelectedIndex = 0
            form.Controls.Add(mru)

            ' A 24-hour time editor set to a quarter to eleven, stepped on an hour by its spin.
            Dim time As New TimeEdit()
            time.Name = "Time"
            time.Location = New Point(440, 330)
            time.Size = New Size(150, 22)
            time.Properties.HourFormat = DevExpress.XtraEditors.Controls.HourFormat.Hour24
            time.Time = DateTime.Today.AddHours(10).AddMinutes(45)
            form.Controls.Add(time)

            ' A calculator editor: its popup works out 12 + 3 * 2 when the form is shown.
            Dim calc As New CalcEdit()
            calc.Name = "Calc"
            calc.Location = New Point(440, 300)
            calc.Size = New Size(150, 22)
            calc.Value = 12D
            form.Controls.Add(calc)
            AddHandler form.Shown, Sub(s, e)
                                       calc.ShowPopup()
                                       For Each c As Char In "+3*2="
                                           CType(GetType(DevExpress.XtraEditors.PopupBaseEdit).GetProperty("PopupForm", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(calc, Nothing), DevExpress.XtraEditors.Popup.PopupBaseForm).ProcessKeyPress(New KeyPressEventArgs(c))
                                       Next
                                       calc.ClosePopup()
                                   End Sub

            ' A popup container control (kept hidden on the form) shown by a popup container editor.
            Dim container As New PopupContainerControl()
            container.Name = "Container"
            container.Size = New Size(180, 60)
            container.Controls.Add(New Label() With {.Text = "Popup content", .AutoSize = True, .Location = New Point(6, 6)})
            form.Controls.Add(container)
            Dim containerEdit As New PopupContainerEdit()
            containerEdit.Name = "ContainerEdit"
            containerEdit.Location = New Point(440, 270)
            containerEdit.Size = New Size(150, 22)
            containerEdit.Properties.PopupControl = container
            form.Controls.Add(containerEdit)
            AddHandler form.Shown, Sub(s, e) containerEdit.ShowPopup()

            ' A color editor set to a web color.
            Dim colorEdit As New ColorEdit()
            colorEdit.Name = "Color"
            colorEdit.Location = New Point(440, 240)
            colorEdit.Size = New Size(150, 22)
            colorEdit.Color = Color.SteelBlue
            form.Controls.Add(colorEdit)

            ' A date editor on a fixed date.
            Dim dateEdit As New DateEdit()
            dateEdit.Name = "Date"
            dateEdit.Location = New Point(440, 210)
            dateEdit.Size = New Size(150, 22)
            dateEdit.DateTime = New DateTime(2026, 12, 15)
            form.Controls.Add(dateEdit)

            Dim tabs As New XtraTabControl()
            tabs.Location = New Point(10, 10)
            tabs.Size = New Size(400, 200)
            For Each caption As String In New String() {"General", "Channels", "Hidden"}
                Dim page As New XtraTabPage()
                page.Text = caption
                page.BackColor = Color.Ivory
                tabs.TabPages.Add(page)
            Next
            tabs.TabPages(2).PageVisible = False
            Dim status As New Label()
            status.Name = "TabStatus"
            status.Location = New Point(10, 220)
            status.Size = New Size(400, 20)
            AddHandler tabs.SelectedPageChanged, Sub(s, e) status.Text = "Selected " & e.Page.Text & " after " & e.PrevPage.Text
            form.Controls.Add(tabs)
            form.Controls.Add(status)
            tabs.SelectedTabPageIndex = 1

            Dim channel As New Label()
            channel.Name = "ChannelStatus"
            channel.Location = New Point(10, 250)
            channel.Size = New Size(400, 20)
            channel.Text = SendOverLoopback("Hello over GenuineTcp")
            tabs.TabPages(1).Controls.Add(New Label() With {.Text = channel.Text, .AutoSize = True, .Location = New Point(8, 8)})
            form.Controls.Add(channel)

            ' The tree list print designer frame on a tree list printed with page headers and horizontal lines:
            ' its check boxes show those options, and checking one writes it back to the tree list.
            Dim printed As New DevExpress.XtraTreeList.TreeList()
            printed.PrintOptions = DevExpress.XtraTreeList.PrintOptionsFlags.PrintPageHeader Or DevExpress.XtraTreeList.PrintOptionsFlags.PrintHorzLines
            Dim printing As New DevExpress.XtraTreeList.Frames.TreeListPrinting()
            printing.Name = "TreeListPrinting"
            printing.Location = New Point(640, 10)
            printing.Size = printing.UserControlSize
            printing.InitFrame(New DevExpress.XtraTreeList.Design.XtraFrameTreeListInit(printed))
            form.Controls.Add(printing)
            AddHandler form.Shown, Sub(s, e) CType(printing.Controls.Find("chbVertLines", True)(0), CheckEdit).Checked = True
            Return form
        End Function

        ''' <summary>Sends the text through a SyncSocketStream to a loopback listener and reads it back through another.</summary>
        Public Function SendOverLoopback(ByVal text As String) As String
            Dim listener As New TcpListener(IPAddress.Loopback, 0)
            listener.Start()
            Try
                Dim manager As New ConnectionManager()
                Using client As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                    client.Connect(CType(listener.LocalEndpoint, IPEndPoint))
                    Using server As Socket = listener.AcceptSocket()
                        Dim writer As IO.Stream = NewSyncSocketStream(client, manager)
                        Dim reader As IO.Stream = NewSyncSocketStream(server, manager)
                        Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(text)
                        writer.Write(data, 0, data.Length)
                        client.Shutdown(SocketShutdown.Send)
                        Dim received As New IO.MemoryStream()
                        Dim buffer(15) As Byte
                        Do
                            Dim n As Integer = reader.Read(buffer, 0, buffer.Length)
                            If n = 0 Then Exit Do
                            received.Write(buffer, 0, n)
                        Loop
                        Return System.Text.Encoding.UTF8.GetString(received.ToArray()) & " (" & manager.BytesSent & " sent, " & manager.BytesReceived & " received)"
                    End Using
                End Using
            Finally
                listener.Stop()
            End Try
        End Function

        ''' <summary>The channel's stream over a connected socket (a Friend class of the channel, as its own transport makes it).</summary>
        Public Function NewSyncSocketStream(ByVal socket As Socket, ByVal manager As ConnectionManager) As IO.Stream
            Dim t As Type = GetType(ConnectionManager).Assembly.GetType("Valvovik.GenuineChannels.GenuineTcp.SyncSocketStream", True)
            Return CType(Activator.CreateInstance(t, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing, New Object() {socket, manager, 5000}, Nothing), IO.Stream)
        End Function

    End Module

End Namespace
