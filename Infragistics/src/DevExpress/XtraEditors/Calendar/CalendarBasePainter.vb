' Lays out and paints a single-month calendar grid into a CalendarObjectInfoArgs. CalcObjectBounds
' measures text, then fills in the content, header and month rectangles in that order, then picks
' the first visible date. DrawObject reads that state back: border, then the header as a button
' with the month and year, then weekday initials, an underline, and six rows of seven day cells.
' The PenaltyIndex and FirstVisibleDate set here are the same values GetDateByPoint in the info
' object uses for hit testing. A CustomDrawDayNumberCell handler can replace the default drawing
' of any cell.
Option Strict On
Option Explicit On 

Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.ComponentModel
Imports System.Windows.Forms

Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Drawing.Helpers
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Calendar
Imports DevExpress.LookAndFeel

Namespace DevExpress.XtraEditors.Calendar
    Public Class CalendarBasePainter
        Inherits StyleObjectPainter

        ''' <summary>
        ''' Kept so HeaderPainter can ask the active look and feel for its button painter at draw
        ''' time.
        ''' </summary>
        Private fLookAndFeel As UserLookAndFeel
        Private fBorderPainter As BorderPainter

        Public Sub New(ByVal lookAndFeel As UserLookAndFeel)
            Me.fLookAndFeel = lookAndFeel
            ' The border painter is created once here and again on each bounds calculation through
            ' UpdatePainters.
            Me.fBorderPainter = CreateBorderPainter()
        End Sub

        Protected Overridable Function CreateBorderPainter() As BorderPainter
            Return New EmptyBorderPainter()
        End Function

        Public ReadOnly Property BorderPainter() As BorderPainter
            Get
                Return fBorderPainter
            End Get
        End Property

        ''' <summary>
        ''' Called at the start of both bounds calculations, so an override of CreateBorderPainter
        ''' that depends on changing settings is picked up before any measuring.
        ''' </summary>
        Protected Overridable Sub UpdatePainters()
            fBorderPainter = CreateBorderPainter()
        End Sub

        Public Overrides Function CalcObjectMinBounds(ByVal e As ObjectInfoArgs) As Rectangle
            UpdatePainters()
            Dim info As CalendarObjectInfoArgs = TryCast(e, CalendarObjectInfoArgs)
            ' Element sizes must be known first, because MinClientSize is built from NumberWidth,
            ' TextHeight and the other measured values.
            CalcElementSize(info)

            Dim minBounds As Rectangle = New Rectangle(Point.Empty, info.MinClientSize)
            Dim save As Rectangle = info.Bounds
            ' Bounds is swapped for the minimal client rectangle so the border painter grows it by
            ' the border width, and the caller's bounds are restored in Finally even if that call
            ' throws.
            Try
                info.Bounds = minBounds
                minBounds = BorderPainter.CalcBoundsByClientRectangle(info)
            Finally
                info.Bounds = save
            End Try

            Return minBounds
        End Function

        Public Overrides Function CalcObjectBounds(ByVal e As ObjectInfoArgs) As Rectangle
            UpdatePainters()
            Dim info As CalendarObjectInfoArgs = TryCast(e, CalendarObjectInfoArgs)

            ' The order matters: sizes feed MinHeaderHeight, Content feeds the header, and
            ' CalcMonthInfo uses Header.Bottom. The bounds themselves come back unchanged; only
            ' the inner rectangles and dates are filled in.
            CalcElementSize(info)
            info.Content = GetObjectClientRectangle(info)
            CalcHeaderInfo(info)
            CalcMonthInfo(info)
            CalcFirstVisibleDate(info)

            Return e.Bounds
        End Function

        Public Overrides Function GetObjectClientRectangle(ByVal e As ObjectInfoArgs) As Rectangle
            Return BorderPainter.GetObjectClientRectangle(e)
        End Function

        Public Overrides Function CalcBoundsByClientRectangle(ByVal e As ObjectInfoArgs) As Rectangle
            Return BorderPainter.CalcBoundsByClientRectangle(e)
        End Function

        Protected Overridable Sub CalcElementSize(ByVal info As CalendarObjectInfoArgs)
            ' Each size is measured only while it is still zero, so the values are cached on the
            ' info object, and a caller resets a field to zero to force a new measurement.
            ' NumberWidth adds 1 pixel and WeekNumberWidth adds 4 pixels to the measured sample
            ' text.
            If info.NumberWidth = 0 Then info.NumberWidth = info.Style.CalcTextSize(info.Graphics, "25", 0).ToSize.Width + 1
            If info.TextHeight = 0 Then info.TextHeight = info.Style.CalcTextSize(info.Graphics, "Wg", 0).ToSize.Height
            If info.HeaderTextHeight = 0 Then info.HeaderTextHeight = info.HeaderStyle.CalcTextSize(info.Graphics, "Wg", 0).ToSize.Height
            If info.WeekNumberWidth = 0 Then
                info.WeekNumberWidth = info.Paint.CalcTextSize(info.Graphics, "99", CalendarObjectInfoArgs.WeekNumberFont, CalendarObjectInfoArgs.WeekNumberFormat, 0).ToSize.Width + 4
            End If
        End Sub

        Protected Overridable Sub CalcHeaderInfo(ByVal info As CalendarObjectInfoArgs)
            ' The header takes the full content width but only the minimal header height; the
            ' month area gets the rest.
            info.Header = New Rectangle(info.Content.Left, info.Content.Top, info.Content.Width, info.MinHeaderHeight)
        End Sub

        Protected Overridable Sub CalcMonthInfo(ByVal info As CalendarObjectInfoArgs)
            info.Month = New Rectangle(info.Content.Left, info.Header.Bottom, info.Content.Width, info.Content.Height - info.Header.Height)
        End Sub

        Protected Overridable Sub CalcFirstVisibleDate(ByVal info As CalendarObjectInfoArgs)
            SetFirstVisibleDate(info, GetFirstVisibleDate(info.EditDate, info.DateFormat))
        End Sub

        ''' <summary>
        ''' PenaltyIndex is reset first, so a normal date always starts with no blank leading cells.
        ''' </summary>
        Public Overridable Sub SetFirstVisibleDate(ByVal info As CalendarObjectInfoArgs, ByVal firstVisibleDate As DateTime)
            info.PenaltyIndex = 0
            info.FirstVisibleDate = firstVisibleDate
            ' MinValue means GetFirstVisibleDate ran past the start of the DateTime range. The
            ' grid then starts at MinValue itself, and its weekday offset becomes the number of
            ' blank cells at the start of the first row, which both DrawMonthNumbers and
            ' GetDateByPoint skip.
            If info.FirstVisibleDate = DateTime.MinValue Then
                info.PenaltyIndex = GetFirstDayOffset(info.FirstVisibleDate, info.DateFormat) - (info.FirstVisibleDate - info.FirstVisibleDate).Days
            End If
        End Sub

        ''' <summary>
        ''' Steps back from the first of the edit month to the nearest first-day-of-week. Example:
        ''' month starts on a Wednesday, week starts on Sunday, the offset is 3, so the grid begins
        ''' on the Sunday three days before.
        ''' </summary>
        Public Overridable Function GetFirstVisibleDate(ByVal editDate As DateTime, ByVal format As System.Globalization.DateTimeFormatInfo) As DateTime
            Dim firstMonthDate As New DateTime(editDate.Year, editDate.Month, 1)
            ' Subtracting days from the first month in the DateTime range throws, and that case is
            ' reported as MinValue.
            Try
                Return firstMonthDate.AddDays(-GetFirstDayOffset(firstMonthDate, format))
            Catch ex As ArgumentOutOfRangeException
                Return DateTime.MinValue
            End Try
        End Function

        Private Function GetFirstDayOffset(ByVal firstMonthDate As DateTime, ByVal format As System.Globalization.DateTimeFormatInfo) As Integer
            ' The +7 keeps the Mod operand positive. Example: month starts Sunday (0), week starts
            ' Monday (1): (7 + 0 - 1) Mod 7 = 6.
            If format.FirstDayOfWeek <> firstMonthDate.DayOfWeek Then
                Return (7 + CInt(firstMonthDate.DayOfWeek) - CInt(format.FirstDayOfWeek)) Mod 7
            Else
                ' A month that begins exactly on the first weekday gets a full row of the previous
                ' month above it, never a zero offset.
                Return 7
            End If
        End Function

        Public Overrides Sub DrawObject(ByVal e As ObjectInfoArgs)
            Dim info As CalendarObjectInfoArgs = TryCast(e, CalendarObjectInfoArgs)
            ' The border is drawn before the content so the content paints over nothing but its
            ' own area.
            BorderPainter.DrawObject(info)
            DrawContent(info)
        End Sub

        Protected Overridable Sub DrawContent(ByVal info As CalendarObjectInfoArgs)
            DrawHeader(info)
            DrawMonthInfo(info)
        End Sub

        Protected Overridable Sub DrawHeader(ByVal info As CalendarObjectInfoArgs)
            DrawHeaderButton(info)

            Dim headerBounds As Rectangle = info.Header
            ' The header text is clipped to the minimal client width, so on a wider control it
            ' stays over the day grid rather than spreading across the whole header.
            headerBounds.Width = Math.Min(headerBounds.Width, info.MinClientSize.Width)
            ' "Y" is the culture's year-month pattern, and the text rectangle is the client area
            ' that the button painter would leave inside the header bounds.
            info.Graphics.DrawString(info.EditDate.ToString("Y"), info.HeaderStyle.Font, info.Cache.GetSolidBrush(info.HeaderStyle.ForeColor), HeaderPainter.GetObjectClientRectangle(New BorderObjectInfoArgs(Nothing, headerBounds, Nothing)), info.HeaderStyle.StrFormat)
        End Sub

        Protected Overridable Sub DrawHeaderButton(ByVal info As CalendarObjectInfoArgs)
            ' With FillBackground off, both the content fill and the header button are skipped,
            ' leaving only the header text.
            If Not info.FillBackground Then Exit Sub
            info.Style.FillRectangle(info.Graphics, info.Content)
            HeaderPainter.DrawObject(New StyleObjectInfoArgs(info.Cache, info.Header, info.HeaderStyle, ObjectState.Normal))
        End Sub

        Protected Overridable Sub DrawMonthInfo(ByVal info As CalendarObjectInfoArgs)
            If info.FillBackground Then info.Style.FillRectangle(info.Graphics, info.Month)
            DrawWeekdaysAbbreviation(info)
            DrawMonthNumbers(info)
        End Sub

        Protected Overridable Sub DrawWeekdaysAbbreviation(ByVal info As CalendarObjectInfoArgs)
            Dim i As Integer
            ' Weekday names are rotated by FirstDayOfWeek and only the first letter is drawn.
            ' Example: week starts Monday (1), column 6 reads index (1 + 6) Mod 7 = 0, Sunday.
            For i = 0 To info.DateFormat.AbbreviatedDayNames.Length - 1
                Dim r As New Rectangle(info.MonthNumbersRect.Left + i * (info.NumberWidth + info.TextIndent), info.Header.Bottom + info.TextIndent, info.NumberWidth, info.TextHeight)
                info.Style.DrawString(info.Graphics, info.DateFormat.AbbreviatedDayNames((CInt(info.DateFormat.FirstDayOfWeek) + i) Mod 7)(0).ToString(), r)
            Next i
            ' The underline sits one indent below the weekday row, which already starts one indent
            ' below the header.
            Dim underlineY As Integer = info.Header.Bottom + 2 * info.TextIndent + info.TextHeight
            DrawUnderline(info, underlineY)

            ' week numbers
            If info.ShowWeekNumbers Then
                ' A one-pixel vertical separator runs down the left edge of the grid, between the
                ' week numbers and the days.
                DrawLine(info, New Rectangle(info.MonthNumbersRect.Left - info.TextIndent, underlineY, 1, info.MonthNumbersRect.Height + 5))
            End If
        End Sub

        Protected Overridable Sub DrawUnderline(ByVal info As CalendarObjectInfoArgs, ByVal y As Integer)
            ' Spans seven cell pitches, starting one indent left of the grid.
            DrawLine(info, New Rectangle(info.MonthNumbersRect.Left - info.TextIndent, y, 7 * info.NumberWidth + 7 * info.TextIndent, info.UnderlineHeight))
        End Sub

        Protected Overridable Sub DrawLine(ByVal info As CalendarObjectInfoArgs, ByVal r As Rectangle)
            ' Lines use a much lighter shade of the style's text colour; the same brush shows days
            ' outside the edit month.
            info.Graphics.FillRectangle(info.Cache.GetSolidBrush(ControlPaint.LightLight(info.Style.ForeColor)), r)
        End Sub

        Protected Overridable Sub DrawMonthNumbers(ByVal info As CalendarObjectInfoArgs)
            Dim x As Integer = info.MonthNumbersRect.Left
            Dim y As Integer = info.MonthNumbersRect.Top
            ' Stays MinValue until a cell is drawn, so a row with no drawn date gets no week
            ' number.
            Dim currentDate As DateTime = DateTime.MinValue
            Dim lightBrush As Brush = info.Cache.GetSolidBrush(ControlPaint.LightLight(info.Style.ForeColor))
            Dim i As Integer = 0
            While i < 6
                Dim j As Integer = 0
                While j < 7
                    ' Only the first row skips cells, and only the PenaltyIndex leading ones; x
                    ' still advances for skipped cells, so the columns stay aligned.
                    If (Not i = 0) OrElse (j >= info.PenaltyIndex) Then
                        Try
                            ' Past the end of the DateTime range AddDays throws, and drawing stops
                            ' for the rest of the grid.
                            currentDate = info.FirstVisibleDate.AddDays(i * 7 + j - info.PenaltyIndex)
                        Catch
                            Exit Sub
                        End Try
                        Dim isCurrentMonth As Boolean = currentDate.Month = info.EditDate.Month
                        Dim r As New Rectangle(x, y, info.NumberWidth + info.TextIndent, info.TextHeight + info.TextIndent)
                        ' A handler receives the cell rectangle, the date and whether it is in the
                        ' edit month or is the edit date; setting Handled suppresses all default
                        ' drawing for that cell, including the today frame.
                        Dim cellArgs As CustomDrawDayNumberCellEventArgs = New CustomDrawDayNumberCellEventArgs(info.Graphics, r, info.Style, currentDate, isCurrentMonth, DrawingDatesAreEqual(info.EditDate, currentDate))
                        RaiseCustomDrawDayNumberCell(cellArgs)
                        If Not cellArgs.Handled Then
                            If DrawingDatesAreEqual(currentDate, info.EditDate) Then
                                DrawEditDateNumber(info, r, isCurrentMonth)
                            Else
                                info.Style.DrawString(info.Graphics, currentDate.Day.ToString(), r, info.Style.Font, (If(isCurrentMonth, info.Cache.GetSolidBrush(info.Style.ForeColor), lightBrush)))
                            End If

                            If DrawingDatesAreEqual(currentDate, DateTime.Today) Then DrawTodayFrame(info, r)
                        End If
                    End If

                    x += info.NumberWidth + info.TextIndent
                    j += 1
                End While
                ' x goes back to the grid's left edge, which is also the right edge of the
                ' week-number column.
                x = info.MonthNumbersRect.Left

                If info.ShowWeekNumbers AndAlso Not currentDate = DateTime.MinValue Then
                    Dim numberRect As New Rectangle(x - info.WeekNumberIndent, y, info.WeekNumberIndent - 3, info.TextHeight)
                    ' The week number is taken from the last date in the row. Example: DayOfYear
                    ' 10 gives 10 \ 7 + 1 = 2.
                    Dim number As String = ((currentDate.DayOfYear \ 7) + 1).ToString()

                    info.Paint.DrawString(info.Graphics, number, CalendarObjectInfoArgs.WeekNumberFont, info.Cache.GetSolidBrush(info.Style.ForeColor), numberRect, CalendarObjectInfoArgs.WeekNumberFormat)
                End If

                i += 1
                y += info.TextHeight + info.TextIndent
            End While
        End Sub

        Protected Overridable Sub DrawEditDateNumber(ByVal info As CalendarObjectInfoArgs, ByVal bounds As Rectangle, ByVal isActive As Boolean)
            ' isActive does not change the highlight; the text is inset by 1 pixel inside the
            ' filled cell.
            info.Graphics.FillRectangle(SystemBrushes.Highlight, bounds)
            info.Style.DrawString(info.Graphics, info.EditDate.Day.ToString(), Rectangle.Inflate(bounds, -1, -1), info.Style.Font, SystemBrushes.HighlightText)
        End Sub

        Protected Overridable Sub DrawTodayFrame(ByVal info As CalendarObjectInfoArgs, ByVal bounds As Rectangle)
            bounds.Width -= 1
            bounds.Height -= 1
            ' Width and height are reduced by 1 first, because DrawRectangle covers one extra
            ' pixel on the right and bottom edges.
            info.Graphics.DrawRectangle(Pens.Red, bounds)
        End Sub

        Public Event CustomDrawDayNumberCell As CustomDrawDayNumberCellEventHandler
        Protected Overridable Sub RaiseCustomDrawDayNumberCell(ByVal e As CustomDrawDayNumberCellEventArgs)
            RaiseEvent CustomDrawDayNumberCell(Me, e)
        End Sub
        Protected Shared Function DrawingDatesAreEqual(ByVal dt1 As DateTime, ByVal dt2 As DateTime) As Boolean
            ' Only the calendar date is compared, so a time of day on EditDate or Today does not
            ' stop a match.
            Return (dt1.Year = dt2.Year AndAlso dt1.Month = dt2.Month AndAlso dt1.Day = dt2.Day)
        End Function

        Protected ReadOnly Property LookAndFeel() As UserLookAndFeel
            Get
                Return fLookAndFeel
            End Get
        End Property

        Public Overridable ReadOnly Property HeaderPainter() As ObjectPainter
            Get
                ' The header is painted with the current look and feel's button painter, so its
                ' style follows the active skin.
                Return Me.fLookAndFeel.ActiveLookAndFeel.Painter.Button
            End Get
        End Property
    End Class
End Namespace
