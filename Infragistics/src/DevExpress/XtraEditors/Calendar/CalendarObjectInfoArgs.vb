' Holds the layout and date state of one calendar: the measured text sizes, the content, header
' and month rectangles, the edit date and the first visible date. CalendarBasePainter writes these
' values while calculating bounds and reads them back while drawing. Derived properties such as
' MinHeaderHeight, DateInfoHeight, MonthNumbersRect and MinClientSize turn the measured sizes into
' pixel geometry on each read. GetDateByPoint inverts that geometry for hit testing. Two shared,
' lazily built objects give the week-number font and its right-aligned format.
Option Strict On
Option Explicit On 

Imports System
Imports System.Drawing
Imports System.Globalization
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Namespace DevExpress.XtraEditors.Calendar
    Public Class CalendarObjectInfoArgs
        Inherits BorderObjectInfoArgs

        Public Sub New()
            MyBase.New()
            fShowWeekNumbers = False
            ' Sizes start at zero so the painter's CalcElementSize measures them on the first
            ' bounds calculation.
            Me.WeekNumberWidth = 0
            Me.TextHeight = 0
            Me.HeaderTextHeight = 0
            Me.NumberWidth = 0
            Me.PenaltyIndex = 0
            fHeader = Rectangle.Empty
            fMonth = Rectangle.Empty
            fContent = Rectangle.Empty
            fFormat = Nothing
            FillBackground = True
            ' Both dates start at today; the first visible date is replaced once the painter
            ' computes the real grid start.
            Me.fEditDate = DateTime.Today
            Me.fFirstVisibleDate = DateTime.Today
        End Sub

        Public Shared ReadOnly Property WeekNumberFont() As Font
            Get
                ' Built once and shared by all instances: a 6-point font of the default control
                ' font's family, or the default font itself if creating it throws.
                If fWeekNumberFont Is Nothing Then
                    Try
                        fWeekNumberFont = New Font(Control.DefaultFont.FontFamily.Name, 6)
                    Catch
                        fWeekNumberFont = Control.DefaultFont
                    End Try
                End If
                Return fWeekNumberFont
            End Get
        End Property
        Public Shared ReadOnly Property WeekNumberFormat() As StringFormat
            Get
                If fWeekNumberFormat Is Nothing Then
                    ' A clone is used so setting the alignment does not change the shared generic
                    ' format; Far right-aligns the week number against the grid.
                    fWeekNumberFormat = TryCast(StringFormat.GenericDefault.Clone(), StringFormat)
                    fWeekNumberFormat.Alignment = StringAlignment.Far
                End If
                Return fWeekNumberFormat
            End Get
        End Property
        Public Overridable Function GetDateByPoint(ByVal pt As Point, ByRef invalid As Boolean) As DateTime
            invalid = False
            ' Points outside the day grid, including the header and the week-number column, return
            ' InvalidDate with invalid set.
            If Not Me.MonthNumbersRect.Contains(pt) Then
                invalid = True
                Return Me.InvalidDate
            End If
            ' Inverts the cell layout used for drawing. Example: NumberWidth 15 and TextIndent 2
            ' give a 17-pixel column pitch, so a point 40 pixels right of the grid's left edge
            ' falls in column 40 \ 17 = 2.
            Dim yIndex As Integer = (pt.Y - Me.MonthNumbersRect.Top) \ (Me.TextHeight + Me.TextIndent)
            Dim xIndex As Integer = (pt.X - Me.MonthNumbersRect.Left) \ (Me.NumberWidth + Me.TextIndent)

            Dim dt As DateTime
            Try
                ' PenaltyIndex is subtracted just as it is when drawing, so a clicked cell maps to
                ' the date painted there.
                dt = Me.FirstVisibleDate.AddDays(yIndex * 7 + xIndex - Me.PenaltyIndex)
            Catch ex As ArgumentOutOfRangeException
                invalid = True
                dt = Me.InvalidDate
            End Try
            Return dt
        End Function
        Public Overridable Function GetDateVisibleIndex(ByVal dt As DateTime) As Integer
            Dim res As Integer
            Try
                ' Counts days from FirstVisibleDate; an earlier date gives a negative number.
                res = (dt - Me.FirstVisibleDate).Days
            Catch
                Return -1
            End Try
            Return res
        End Function
        Protected fShowWeekNumbers As Boolean
        Public Overridable Property ShowWeekNumbers() As Boolean
            Get
                Return fShowWeekNumbers
            End Get
            Set(ByVal Value As Boolean)
                fShowWeekNumbers = Value
            End Set
        End Property

        Protected fHeader As Rectangle
        Public Property Header() As Rectangle
            Get
                Return fHeader
            End Get
            Set(ByVal Value As Rectangle)
                fHeader = Value
            End Set
        End Property
        Protected fContent As Rectangle
        Public Property Content() As Rectangle
            Get
                Return fContent
            End Get
            Set(ByVal Value As Rectangle)
                fContent = Value
            End Set
        End Property
        Protected fMonth As Rectangle
        Public Property Month() As Rectangle
            Get
                Return fMonth
            End Get
            Set(ByVal Value As Rectangle)
                fMonth = Value
            End Set
        End Property
        Protected fFormat As DateTimeFormatInfo
        Private fHeaderStyle As ViewStyle
        Public Property HeaderStyle() As ViewStyle
            Get
                Return Me.fHeaderStyle
            End Get
            Set(ByVal value As ViewStyle)
                Me.fHeaderStyle = value
            End Set
        End Property

        Public Overridable ReadOnly Property TextIndent() As Integer
            Get
                Return 2
            End Get
        End Property

        Public Overridable ReadOnly Property MinHeaderHeight() As Integer
            Get
                ' Header text height plus one indent above and below. Example: HeaderTextHeight 13
                ' gives 13 + 4 = 17.
                Return Me.HeaderTextHeight + 2 * Me.TextIndent
            End Get
        End Property

        Public Overridable ReadOnly Property DateInfoHeight() As Integer
            Get
                ' Vertical distance from the header top to the first row of day numbers: header,
                ' weekday row, three indents and the underline. Example: MinHeaderHeight 17 and
                ' TextHeight 13 give 17 + 13 + 6 + 1 = 37.
                Return Me.MinHeaderHeight + Me.TextHeight + 3 * Me.TextIndent + Me.UnderlineHeight
            End Get
        End Property

        Public Overridable ReadOnly Property UnderlineHeight() As Integer
            Get
                Return 1
            End Get
        End Property

        Public Overridable ReadOnly Property MonthNumbersRect() As Rectangle
            Get
                ' Left edge leaves the week-number column and one empty NumberWidth margin. Size
                ' is 7 columns with 6 gaps by 6 rows. Example: NumberWidth 15, TextIndent 2,
                ' TextHeight 13 give 117 by 90.
                Return New Rectangle(New Point(Content.Left + WeekNumberIndent + NumberWidth, Header.Top + DateInfoHeight), New Size(7 * NumberWidth + 6 * TextIndent, 6 * (TextHeight + TextIndent)))
            End Get
        End Property
        Public Overridable ReadOnly Property WeekNumberIndent() As Integer
            Get
                ' With week numbers hidden, the column takes no space in any of the layout sums.
                If Not ShowWeekNumbers Then Return 0
                Return WeekNumberWidth
            End Get
        End Property

        Public Overridable ReadOnly Property MinClientSize() As Size
            Get
                ' Nine number widths allow seven columns plus a margin of one number width on each
                ' side. Example: NumberWidth 15, TextIndent 2, no week numbers gives 135 + 12 =
                ' 147 wide, and with DateInfoHeight 37 and TextHeight 13, 37 + 78 + 14 = 129 high.
                Dim w As Integer = 9 * Me.NumberWidth + 6 * Me.TextIndent + Me.WeekNumberIndent
                Return New Size(w, Me.DateInfoHeight + 6 * Me.TextHeight + 7 * Me.TextIndent)
            End Get
        End Property
        Public Overridable Property DateFormat() As DateTimeFormatInfo
            Get
                ' While no format is set, each read returns the current culture's format, so a
                ' later culture change shows up without setting this again.
                If fFormat Is Nothing Then Return System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat
                Return fFormat
            End Get
            Set(ByVal Value As DateTimeFormatInfo)
                fFormat = Value
            End Set
        End Property

        Private fEditDate As DateTime
        Public Property EditDate() As DateTime
            Get
                Return Me.fEditDate
            End Get
            Set(ByVal value As DateTime)
                Me.fEditDate = value
            End Set
        End Property
        Private fFirstVisibleDate As DateTime
        Public Property FirstVisibleDate() As DateTime
            Get
                Return Me.fFirstVisibleDate
            End Get
            Set(ByVal value As DateTime)
                Me.fFirstVisibleDate = value
            End Set
        End Property
        Public Shared ReadOnly Property InvalidDate() As DateTime
            Get
                ' Same value that SetFirstVisibleDate treats as the start of the DateTime range.
                Return DateTime.MinValue
            End Get
        End Property
        Public TextHeight As Integer
        Public HeaderTextHeight As Integer
        Public NumberWidth As Integer
        Public WeekNumberWidth As Integer
        ''' <summary>
        ''' Number of empty cells at the start of the first grid row, set by the painter and
        ''' honoured by drawing and hit testing.
        ''' </summary>
        Public PenaltyIndex As Integer
        ''' <summary>
        ''' When False, the painter skips the content, header and month background fills.
        ''' </summary>
        Public FillBackground As Boolean
        Private Shared fWeekNumberFont As Font = Nothing
        Private Shared fWeekNumberFormat As StringFormat = Nothing
    End Class
End Namespace
