' Example of the control suite's tree family (Infragistics): the tree (nodes and columns), scroll bar, progress bar, pager,
' print document and print preview controls, each created on a form and driven through its own code.
' Run: xvfb-run -a mono bin/Debug/net48/Infragistics.Example.exe Tree [--close]
Imports System.Drawing.Printing
Imports Infragistics.Win.UltraWinScrollBar
Imports Infragistics.Win.UltraWinProgressBar
Imports Infragistics.Win.Pager
Imports Infragistics.Win.Printing

Namespace InfragisticsExample

    Public Module TreeExample

        Public Function BuildForm() As Form
            Dim form As New Form()
            form.Text = "Infragistics tree family"
            form.ClientSize = New Size(640, 420)

            Dim progress As New UltraProgressBar()
            progress.Location = New Point(10, 10)
            progress.Size = New Size(300, 24)
            progress.Minimum = 0
            progress.Maximum = 200
            progress.Value = 50
            form.Controls.Add(progress)

            ' The scroll bar drives the progress bar: each scroll moves the value.
            Dim scrollBar As New UltraScrollBar()
            scrollBar.Orientation = Orientation.Horizontal
            scrollBar.Location = New Point(10, 44)
            scrollBar.Size = New Size(300, 18)
            scrollBar.Minimum = 0
            scrollBar.Maximum = 209
            scrollBar.LargeChange = 10
            scrollBar.SmallChange = 5
            AddHandler scrollBar.ValueChanged, Sub(s, e) progress.Value = Math.Min(progress.Maximum, scrollBar.Value)
            form.Controls.Add(scrollBar)
            scrollBar.PerformAction(ScrollBarAction.LargeIncrement, False, False)

            ' A pager content control holding a strip of buttons wider than itself, paged by a PagerInfo.
            Dim pager As New UltraPagerContentControl()
            pager.Location = New Point(10, 76)
            pager.Size = New Size(300, 30)
            Dim strip As New FlowLayoutPanel()
            strip.Size = New Size(900, 28)
            For i As Integer = 1 To 12
                Dim b As New Button()
                b.Text = "Item " & i
                b.Size = New Size(70, 24)
                strip.Controls.Add(b)
            Next
            pager.Controls.Add(strip)
            form.Controls.Add(pager)
            Dim pagerInfo As New PagerInfo()
            pagerInfo.Orientation = Orientation.Horizontal
            pagerInfo.ContentControl = pager
            AddHandler form.Shown, Sub(s, e) pagerInfo.Position = 140

            ' A print document with a header and footer; its body prints a line per page, three pages.
            Dim document As New UltraPrintDocument()
            document.Header.TextCenter = "Tree family example"
            document.Footer.TextRight = "Page [Page #]"
            Dim pages As Integer = 0
            AddHandler document.PrintPage, Sub(s, e)
                                                pages += 1
                                                e.Graphics.DrawString("Page body " & pages, SystemFonts.DefaultFont, Brushes.Black, e.MarginBounds.Location)
                                                e.HasMorePages = pages < 3
                                            End Sub
            ' The preview control shows the document's pages; the thumbnail shows the preview control's pages.
            Dim preview As New UltraPrintPreviewControl()
            preview.Name = "Preview"
            preview.Location = New Point(10, 146)
            preview.Size = New Size(420, 260)
            preview.AutoGeneratePreview = False
            preview.Document = document
            form.Controls.Add(preview)
            Dim thumbnail As New UltraPrintPreviewThumbnail()
            thumbnail.Location = New Point(440, 146)
            thumbnail.Size = New Size(190, 260)
            thumbnail.PreviewControl = preview
            form.Controls.Add(thumbnail)

            Dim status As New Label()
            status.Location = New Point(10, 116)
            status.Size = New Size(300, 20)
            status.Name = "PrintStatus"
            form.Controls.Add(status)
            AddHandler form.Shown, Sub(s, e)
                                       pages = 0
                                       Dim images As List(Of Bitmap) = PrintToImages(document, New Size(850, 1100), 10)
                                       status.Text = "Printed " & images.Count & " pages"
                                       ' Preview pages come from printing through the framework's print system, which
                                       ' needs an installed printer.
                                       Try
                                           pages = 0
                                           preview.GeneratePreview(False)
                                           status.Text &= "; preview shows " & preview.PageCount & " pages"
                                       Catch ex As InvalidPrinterException
                                           status.Text &= "; preview: " & ex.Message
                                       End Try
                                   End Sub
            form.Tag = document
            AddTree(form)
            Return form
        End Function

        ''' <summary>An UltraTree of nodes with two columns.</summary>
        Private Sub AddTree(ByVal form As Form)
            Dim tree As New Infragistics.Win.UltraWinTree.UltraTree()
            tree.Name = "Tree"
            tree.Location = New Point(320, 10)
            tree.Size = New Size(310, 126)
            Dim columnSet As Object = tree.ColumnSettings.ColumnSets.Add("Files")
            columnSet.Columns.Add("Name").Text = "Name"
            columnSet.Columns.Add("Size").Text = "Size"
            tree.NodeLevelOverrides(1).ColumnSet = columnSet
            Dim root As Object = tree.Nodes.Add("Documents", "Documents")
            For Each name As String In New String() {"Letter.txt", "Budget.xls", "Notes.doc"}
                Dim node As Object = root.Nodes.Add(name, name)
                node.SetCellValue(columnSet.Columns("Name"), name)
                node.SetCellValue(columnSet.Columns("Size"), (name.Length * 3).ToString() & " KB")
            Next
            tree.Nodes.Add("Pictures", "Pictures").Nodes.Add("Holiday.jpg", "Holiday.jpg")
            root.Expanded = True
            root.Nodes(1).Selected = True
            form.Controls.Add(tree)
        End Sub

        ''' <summary>
        ''' The print system's part (no printer or spooler here): runs the document's page loop as PrintDocument.Print
        ''' does, each page drawn on a bitmap of pageSize (hundredths of an inch) with one-inch margins.
        ''' </summary>
        Public Function PrintToImages(ByVal document As PrintDocument, ByVal pageSize As Size, ByVal maximumPages As Integer) As List(Of Bitmap)
            Dim images As New List(Of Bitmap)()
            Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
            Dim t As Type = GetType(PrintDocument)
            Dim beginArgs As New PrintEventArgs()
            t.GetMethod("OnBeginPrint", flags).Invoke(document, New Object() {beginArgs})
            If beginArgs.Cancel Then Return images
            Dim pageBounds As New Rectangle(Point.Empty, pageSize)
            Dim marginBounds As Rectangle = Rectangle.Inflate(pageBounds, -100, -100)
            Dim more As Boolean = True
            While more AndAlso images.Count < maximumPages
                Dim page As New Bitmap(pageSize.Width, pageSize.Height)
                Using g As Graphics = Graphics.FromImage(page)
                    g.Clear(Color.White)
                    Dim args As New PrintPageEventArgs(g, marginBounds, pageBounds, Nothing)
                    t.GetMethod("OnPrintPage", flags).Invoke(document, New Object() {args})
                    If args.Cancel Then
                        page.Dispose()
                        Exit While
                    End If
                    more = args.HasMorePages
                End Using
                images.Add(page)
            End While
            t.GetMethod("OnEndPrint", flags).Invoke(document, New Object() {New PrintEventArgs()})
            Return images
        End Function

    End Module

End Namespace
