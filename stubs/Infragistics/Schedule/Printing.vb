' Stand-in for the control vendor's schedule print engine (Infragistics.Win.UltraWinSchedule.Printing.PrintManager
' and the page data it hands the print elements: DateHeaderInfo, MemoItem, CalendarDetailItem), which is not in the
' code base. Written from its callers in UltraSchedulePrintDocument and the Printing elements. It is a plain
' renderer: each page covers the next day, week, month or year of the print range (by the print style), and the
' page shows the matching schedule view, set to the page's dates, drawn into the page's body.
Imports System.Drawing.Printing

Namespace Infragistics.Win.UltraWinSchedule.Printing

    ''' <summary>The measures and captions of a page's date header.</summary>
    Friend Class DateHeaderInfo
        Friend AreaHeight As Integer
        Friend DateCaption As String = String.Empty
        Friend DateCaptionHeight As Integer
        Friend DayCaption As String = String.Empty
        Friend DayCaptionHeight As Integer
        Friend DisplayDateCaptions As Boolean = True
        Friend DisplayMonthViewMulti As Boolean
        Friend IncludeMonthViewMulti As Boolean
        Friend MonthViewMultiSize As Size
        ''' <summary>The space between the header's border and its captions.</summary>
        Friend Padding As New Margins(4, 4, 4, 4, False)

        Friend ReadOnly Property HasPadding() As Boolean
            Get
                Return Me.Padding.ShouldSerialize()
            End Get
        End Property
    End Class

    ''' <summary>One appointment as the memo style prints it, with the measured heights of its fields.</summary>
    Friend Class MemoItem
        Friend ReadOnly Appointment As Appointment
        Friend Subject As String
        Friend Location As String
        Friend Start As String
        Friend [End] As String
        Friend Recurrence As String
        Friend RecurrencePattern As String
        Friend OwnerName As String
        Friend Description As String
        Friend TitleHeight As Integer
        Friend SubjectHeight As Integer
        Friend LocationHeight As Integer
        Friend StartHeight As Integer
        Friend EndHeight As Integer
        Friend RecurrenceHeight As Integer
        Friend RecurrencePatternHeight As Integer
        Friend DescriptionHeight As Integer
        Friend LabelColumnWidth As Integer

        ''' <summary>The height of the whole memo: its title and each of its fields.</summary>
        Friend ReadOnly Property TotalHeight() As Integer
            Get
                Return Me.TitleHeight + Me.SubjectHeight + Me.LocationHeight + Me.StartHeight + Me.EndHeight + Me.RecurrenceHeight + Me.RecurrencePatternHeight + Me.DescriptionHeight
            End Get
        End Property

        ''' <summary>Measures the fields in font, the description wrapped to width.</summary>
        Friend Sub Measure(ByVal font As Font, ByVal width As Integer)
            Dim lineHeight As Integer = font.Height
            Me.LabelColumnWidth = TextRenderer.MeasureText("Recurrence Pattern: ", font).Width
            Me.TitleHeight = lineHeight * 2
            Me.SubjectHeight = If(String.IsNullOrEmpty(Me.Subject), 0, lineHeight)
            Me.LocationHeight = If(String.IsNullOrEmpty(Me.Location), 0, lineHeight)
            Me.StartHeight = lineHeight
            Me.EndHeight = lineHeight
            Me.RecurrenceHeight = If(String.IsNullOrEmpty(Me.Recurrence), 0, lineHeight)
            Me.RecurrencePatternHeight = If(String.IsNullOrEmpty(Me.RecurrencePattern), 0, lineHeight)
            If String.IsNullOrEmpty(Me.Description) Then
                Me.DescriptionHeight = 0
            Else
                Me.DescriptionHeight = TextRenderer.MeasureText(Me.Description, font, New Size(Math.Max(1, width), Integer.MaxValue), TextFormatFlags.WordBreak).Height + lineHeight
            End If
        End Sub

        Friend Sub New(ByVal appointment As Appointment)
            Me.Appointment = appointment
            Me.Subject = appointment.Subject
            Me.Location = appointment.Location
            Me.Start = appointment.StartDateTime.ToString("f")
            Me.End = appointment.EndDateTime.ToString("f")
            Me.Recurrence = If(appointment.Recurrence Is Nothing, String.Empty, appointment.Recurrence.PatternFrequency.ToString())
            Me.RecurrencePattern = If(appointment.Recurrence Is Nothing, String.Empty, appointment.Recurrence.Description)
            Me.OwnerName = If(appointment.Owner Is Nothing, String.Empty, appointment.Owner.Name)
            Me.Description = appointment.Description
        End Sub
    End Class

    ''' <summary>One appointment as the calendar details style prints it.</summary>
    Friend Class CalendarDetailItem
        Friend ReadOnly Appointment As Appointment
        Friend TimeRange As String
        Friend AppointmentInfo As String
        Friend Description As String
        Friend AppointmentHeaderHeight As Integer
        Friend AppointmentDetailsHeight As Integer
        Friend AppointmentTimeRangeWidth As Integer
        ''' <summary>The date header printed above the first appointment of each day (Nothing for the others).</summary>
        Friend DateHeader As DateHeaderInfo

        ''' <summary>The height of the appointment's header line and details.</summary>
        Friend ReadOnly Property TotalAppointmentHeight() As Integer
            Get
                Return Me.AppointmentHeaderHeight + Me.AppointmentDetailsHeight
            End Get
        End Property

        ''' <summary>Measures the appointment's lines in font, the description wrapped to width.</summary>
        Friend Sub Measure(ByVal font As Font, ByVal width As Integer)
            Me.AppointmentHeaderHeight = font.Height + 2
            Me.AppointmentTimeRangeWidth = TextRenderer.MeasureText("12:00 AM - 12:00 AM ", font).Width
            If String.IsNullOrEmpty(Me.Description) Then
                Me.AppointmentDetailsHeight = 0
            Else
                Me.AppointmentDetailsHeight = TextRenderer.MeasureText(Me.Description, font, New Size(Math.Max(1, width - Me.AppointmentTimeRangeWidth), Integer.MaxValue), TextFormatFlags.WordBreak).Height
            End If
        End Sub

        Friend Sub New(ByVal appointment As Appointment)
            Me.Appointment = appointment
            Me.TimeRange = If(appointment.AllDayEvent, String.Empty, appointment.StartDateTime.ToString("t") & " - " & appointment.EndDateTime.ToString("t"))
            Me.AppointmentInfo = appointment.Subject & If(appointment.Location.Length > 0, " (" & appointment.Location & ")", String.Empty)
            Me.Description = appointment.Description
        End Sub
    End Class

    ''' <summary>Runs a print of an UltraSchedulePrintDocument page by page.</summary>
    Friend Class PrintManager
        Implements IDisposable

        Private ReadOnly _document As UltraSchedulePrintDocument
        Private ReadOnly _pages As New List(Of DateTime())()
        Private _pageIndex As Integer = -1
        Private _measureBitmap As Bitmap
        Private _measureGraphics As Graphics
        Private _dayView As UltraDayView
        Private _weekView As UltraWeekView
        Private _monthViewSingle As UltraMonthViewSingle
        Private _monthViewMulti As UltraMonthViewMulti
        Private _monthViewMultiDateHeader As UltraMonthViewMulti
        Private _noteFont As Font

        Friend Sub New(ByVal document As UltraSchedulePrintDocument)
            Me._document = document
        End Sub

#Region "Pages"

        ''' <summary>Works out the pages of the print; False when there is nothing to print.</summary>
        Friend Function BeginPrint() As Boolean
            Me._pages.Clear()
            Me._pageIndex = -1
            If Me._document.CalendarInfo Is Nothing Then Return False
            Dim first As DateTime = Me._document.StartDate.Date
            Dim last As DateTime = Me._document.EndDate.Date
            If Me._document.PrintRange = SchedulePrintRange.Selection AndAlso Me._document.CalendarInfo.SelectedDateRanges.Count > 0 Then
                first = Me._document.CalendarInfo.SelectedDateRanges(0).StartDate.Date
                last = Me._document.CalendarInfo.SelectedDateRanges(Me._document.CalendarInfo.SelectedDateRanges.Count - 1).EndDate.Date
            End If
            If last < first Then last = first
            Dim current As DateTime = first
            While current <= last
                Dim pageEnd As DateTime
                Select Case Me._document.PrintStyle
                    Case SchedulePrintStyle.Weekly
                        pageEnd = current.AddDays(6)
                    Case SchedulePrintStyle.Monthly
                        pageEnd = New DateTime(current.Year, current.Month, 1).AddMonths(1).AddDays(-1)
                    Case SchedulePrintStyle.Yearly
                        pageEnd = New DateTime(current.Year, 12, 31)
                    Case SchedulePrintStyle.CalendarDetails, SchedulePrintStyle.Memo
                        pageEnd = last
                    Case Else
                        pageEnd = current
                End Select
                If pageEnd > last Then pageEnd = last
                Me._pages.Add(New DateTime() {current, pageEnd})
                current = pageEnd.AddDays(1)
            End While
            Return Me._pages.Count > 0
        End Function

        Friend Sub EndPrint()
            Me._pageIndex = -1
        End Sub

        Friend Sub PrintPageStart(ByVal e As Infragistics.Win.Printing.PagePrintingEventArgs)
            Me._pageIndex += 1
        End Sub

        Friend Sub PrintPageEnd(ByVal e As Infragistics.Win.Printing.PagePrintedEventArgs)
            e.HasMorePages = Me._pageIndex + 1 < Me._pages.Count
        End Sub

        ''' <summary>Draws the page: its dates as a caption, then the schedule view of its style.</summary>
        Friend Sub PrintPage(ByVal e As PrintPageEventArgs)
            If Me._pageIndex < 0 OrElse Me._pageIndex >= Me._pages.Count Then Return
            Dim bounds As Rectangle = e.MarginBounds
            Dim caption As String = If(Me.PageStartDate = Me.PageEndDate, Me.PageStartDate.ToString("D"), Me.PageStartDate.ToString("D") & " - " & Me.PageEndDate.ToString("D"))
            Using captionFont As New Font(FontFamily.GenericSansSerif, 14.0F, FontStyle.Bold)
                e.Graphics.DrawString(caption, captionFont, Brushes.Black, bounds.Location)
                Dim captionHeight As Integer = CInt(Math.Ceiling(captionFont.GetHeight(e.Graphics))) + 8
                bounds = New Rectangle(bounds.X, bounds.Y + captionHeight, bounds.Width, Math.Max(1, bounds.Height - captionHeight))
            End Using
            Select Case Me._document.PrintStyle
                Case SchedulePrintStyle.Memo
                    Me.DrawList(e.Graphics, bounds, Me.CurrentMemoItemsText())
                Case SchedulePrintStyle.CalendarDetails
                    Me.DrawList(e.Graphics, bounds, Me.CurrentCalendarDetailsText())
                Case Else
                    Dim control As Control = Me.ControlForStyle()
                    If control Is Nothing Then Return
                    control.Size = bounds.Size
                    Using bitmap As New Bitmap(Math.Max(1, bounds.Width), Math.Max(1, bounds.Height))
                        control.DrawToBitmap(bitmap, New Rectangle(Point.Empty, bitmap.Size))
                        e.Graphics.DrawImage(bitmap, bounds.Location)
                    End Using
            End Select
        End Sub

        Private Sub DrawList(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal lines As List(Of String))
            Dim y As Single = bounds.Y
            For Each line As String In lines
                g.DrawString(line, Me.NoteFont, Brushes.Black, New RectangleF(bounds.X, y, bounds.Width, bounds.Bottom - y))
                y += g.MeasureString(line, Me.NoteFont, bounds.Width).Height + 4
                If y > bounds.Bottom Then Exit For
            Next
        End Sub

        Friend ReadOnly Property PageStartDate() As DateTime
            Get
                If Me._pageIndex < 0 OrElse Me._pageIndex >= Me._pages.Count Then Return Me._document.StartDate.Date
                Return Me._pages(Me._pageIndex)(0)
            End Get
        End Property

        Friend ReadOnly Property PageEndDate() As DateTime
            Get
                If Me._pageIndex < 0 OrElse Me._pageIndex >= Me._pages.Count Then Return Me._document.EndDate.Date
                Return Me._pages(Me._pageIndex)(1)
            End Get
        End Property

        ''' <summary>A page of the print is one page of paper here.</summary>
        Friend ReadOnly Property PagesInLogicalPage() As Integer
            Get
                Return 1
            End Get
        End Property

        Friend ReadOnly Property PageInProgress() As Integer
            Get
                Return 1
            End Get
        End Property

        Friend ReadOnly Property OwnersInPage() As Owner()
            Get
                Return Me._document.CalendarInfo.Owners.CreateArray(True, False)
            End Get
        End Property

        Friend ReadOnly Property MaximumCalendarSectionHeight() As Integer
            Get
                Return Integer.MaxValue
            End Get
        End Property

        Friend ReadOnly Property NoteFont() As Font
            Get
                If Me._noteFont Is Nothing Then Me._noteFont = New Font(FontFamily.GenericSansSerif, 9.0F)
                Return Me._noteFont
            End Get
        End Property

        Private Function PageAppointments() As List(Of Appointment)
            Dim result As New List(Of Appointment)()
            For Each appt As Appointment In Me._document.CalendarInfo.GetAppointmentsInRange(Me.PageStartDate, UltraCalendarInfo.ForceLatestTimeOfDay(Me.PageEndDate))
                result.Add(appt)
            Next
            Return result
        End Function

        ''' <summary>The width of the page body the items are printed in.</summary>
        Private ReadOnly Property PrintWidth() As Integer
            Get
                Try
                    Dim settings As PageSettings = Me._document.DefaultPageSettings
                    Return Math.Max(100, settings.Bounds.Width - settings.Margins.Left - settings.Margins.Right)
                Catch ex As Exception
                    Return 700
                End Try
            End Get
        End Property

        Friend ReadOnly Property CurrentMemoItems() As MemoItem()
            Get
                Dim items As New List(Of MemoItem)()
                For Each appt As Appointment In Me.PageAppointments()
                    Dim item As New MemoItem(appt)
                    item.Measure(Me.NoteFont, Me.PrintWidth)
                    items.Add(item)
                Next
                Return items.ToArray()
            End Get
        End Property

        Friend ReadOnly Property CurrentCalendarDetails() As CalendarDetailItem()
            Get
                Dim items As New List(Of CalendarDetailItem)()
                Dim lastDate As DateTime = DateTime.MinValue
                For Each appt As Appointment In Me.PageAppointments()
                    Dim item As New CalendarDetailItem(appt)
                    item.Measure(Me.NoteFont, Me.PrintWidth)
                    If appt.StartDateTime.Date <> lastDate Then
                        lastDate = appt.StartDateTime.Date
                        item.DateHeader = Me.HeaderInfo(lastDate.ToString("D"))
                    End If
                    items.Add(item)
                Next
                Return items.ToArray()
            End Get
        End Property

        Private Function CurrentMemoItemsText() As List(Of String)
            Dim lines As New List(Of String)()
            For Each item As MemoItem In Me.CurrentMemoItems
                lines.Add(String.Format("{0}{1}{2} - {3}{1}{4}", item.Subject, ControlChars.CrLf, item.Start, item.End, item.Description))
            Next
            Return lines
        End Function

        Private Function CurrentCalendarDetailsText() As List(Of String)
            Dim lines As New List(Of String)()
            For Each item As CalendarDetailItem In Me.CurrentCalendarDetails
                lines.Add(String.Format("{0:d} {1} {2}", item.Appointment.StartDateTime, item.TimeRange, item.AppointmentInfo))
            Next
            Return lines
        End Function

#End Region

#Region "Date header"

        Private Function HeaderInfo(ByVal caption As String) As DateHeaderInfo
            Dim info As New DateHeaderInfo()
            info.DateCaption = caption
            info.DateCaptionHeight = Me.NoteFont.Height * 2
            info.AreaHeight = info.DateCaptionHeight + info.Padding.Top + info.Padding.Bottom
            Return info
        End Function

        Friend ReadOnly Property DateHeaderInfoDaily() As DateHeaderInfo
            Get
                Dim info As DateHeaderInfo = Me.HeaderInfo(Me.PageStartDate.ToString("D"))
                info.DayCaption = Me.PageStartDate.ToString("dddd")
                info.DayCaptionHeight = Me.NoteFont.Height
                Return info
            End Get
        End Property

        Friend ReadOnly Property DateHeaderInfoWeekly() As DateHeaderInfo
            Get
                Return Me.HeaderInfo(Me.PageStartDate.ToString("D") & " - " & Me.PageEndDate.ToString("D"))
            End Get
        End Property

        Friend ReadOnly Property DateHeaderInfoMonthly() As DateHeaderInfo
            Get
                Return Me.HeaderInfo(Me.PageStartDate.ToString("Y"))
            End Get
        End Property

        Friend ReadOnly Property DateHeaderInfoYearly() As DateHeaderInfo
            Get
                Return Me.HeaderInfo(Me.PageStartDate.Year.ToString())
            End Get
        End Property

        Friend ReadOnly Property DateHeaderInfoCalendarDetails() As DateHeaderInfo
            Get
                Return Me.HeaderInfo(Me.PageStartDate.ToString("D"))
            End Get
        End Property

#End Region

#Region "Controls"

        Private Function ControlForStyle() As Control
            Select Case Me._document.PrintStyle
                Case SchedulePrintStyle.Daily
                    Return Me.DayView
                Case SchedulePrintStyle.Weekly
                    Return Me.WeekView
                Case SchedulePrintStyle.Monthly
                    Return Me.MonthViewSingle
                Case Else
                    Return Me.MonthViewMulti
            End Select
        End Function

        Private Sub InitControl(ByVal control As UltraScheduleControlBase)
            control.CalendarInfo = Me._document.CalendarInfo
            control.CalendarLook = Me._document.CalendarLook
            control.CalendarInfo.ActiveDay = control.CalendarInfo.GetDay(Me.PageStartDate, True)
        End Sub

        Friend ReadOnly Property DayView() As UltraDayView
            Get
                If Me._dayView Is Nothing Then Me._dayView = New UltraDayView()
                Me.InitControl(Me._dayView)
                Return Me._dayView
            End Get
        End Property

        Friend ReadOnly Property WeekView() As UltraWeekView
            Get
                If Me._weekView Is Nothing Then Me._weekView = New UltraWeekView()
                Me.InitControl(Me._weekView)
                Return Me._weekView
            End Get
        End Property

        Friend ReadOnly Property MonthViewSingle() As UltraMonthViewSingle
            Get
                If Me._monthViewSingle Is Nothing Then Me._monthViewSingle = New UltraMonthViewSingle()
                Me.InitControl(Me._monthViewSingle)
                Return Me._monthViewSingle
            End Get
        End Property

        Friend ReadOnly Property MonthViewMulti() As UltraMonthViewMulti
            Get
                If Me._monthViewMulti Is Nothing Then Me._monthViewMulti = New UltraMonthViewMulti()
                Me.InitControl(Me._monthViewMulti)
                Return Me._monthViewMulti
            End Get
        End Property

        Friend ReadOnly Property MonthViewMultiDateHeader() As UltraMonthViewMulti
            Get
                If Me._monthViewMultiDateHeader Is Nothing Then Me._monthViewMultiDateHeader = New UltraMonthViewMulti()
                Me.InitControl(Me._monthViewMultiDateHeader)
                Return Me._monthViewMultiDateHeader
            End Get
        End Property

        Friend Function IsDateHeaderMonthViewMulti(ByVal control As Object) As Boolean
            Return control IsNot Nothing AndAlso control Is Me._monthViewMultiDateHeader
        End Function

        Friend Function GetMeasurementGraphics() As Graphics
            If Me._measureGraphics Is Nothing Then
                Me._measureBitmap = New Bitmap(1, 1)
                Me._measureGraphics = Graphics.FromImage(Me._measureBitmap)
            End If
            Return Me._measureGraphics
        End Function

        ''' <summary>The index of the time slot holding the time of day, for slots of the interval starting at the
        ''' offset.</summary>
        Friend Shared Function GetTimeSlotIndex(ByVal interval As TimeSlotInterval, ByVal time As TimeSpan, ByVal offset As TimeSpan) As Integer
            Dim minutes As Double = time.Subtract(offset).TotalMinutes
            If minutes < 0 Then minutes += 24 * 60
            Return CInt(Math.Floor(minutes / CInt(interval)))
        End Function

#End Region

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each c As Control In New Control() {Me._dayView, Me._weekView, Me._monthViewSingle, Me._monthViewMulti, Me._monthViewMultiDateHeader}
                If c IsNot Nothing Then c.Dispose()
            Next
            If Me._measureGraphics IsNot Nothing Then Me._measureGraphics.Dispose()
            If Me._measureBitmap IsNot Nothing Then Me._measureBitmap.Dispose()
            If Me._noteFont IsNot Nothing Then Me._noteFont.Dispose()
        End Sub

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinSchedule.Printing

    Partial Friend Class DateHeaderFormatManager

        ''' <summary>
        ''' The months a range of dates is mostly about (the first day of each): those with at least half of their days
        ''' in the range, or, when none has, the month with the most days in it. A month view page that begins in
        ''' the last days of the month before and ends early in the month after is about the month in the middle.
        ''' </summary>
        Friend Function GetPrimaryMonths(ByVal startDate As DateTime, ByVal endDate As DateTime) As DateTime()
            Dim first As DateTime = startDate.Date
            Dim last As DateTime = endDate.Date
            If last < first Then last = first
            Dim result As New List(Of DateTime)()
            Dim best As DateTime = New DateTime(first.Year, first.Month, 1)
            Dim bestDays As Integer = -1
            Dim month As DateTime = New DateTime(first.Year, first.Month, 1)
            While month <= last
                Dim monthEnd As DateTime = month.AddMonths(1).AddDays(-1)
                Dim from As DateTime = If(month > first, month, first)
                Dim [to] As DateTime = If(monthEnd < last, monthEnd, last)
                Dim daysIn As Integer = CInt([to].Subtract(from).TotalDays) + 1
                If daysIn * 2 >= DateTime.DaysInMonth(month.Year, month.Month) Then result.Add(month)
                If daysIn > bestDays Then
                    bestDays = daysIn
                    best = month
                End If
                If month.Year = 9999 AndAlso month.Month = 12 Then Exit While
                month = month.AddMonths(1)
            End While
            If result.Count = 0 Then result.Add(best)
            Return result.ToArray()
        End Function

    End Class

End Namespace
