#Region "Namespace Imports"

Imports System.Drawing
Imports System.Windows.Forms

Imports Infragistics.Shared

#End Region ' Namespace Imports

Namespace Infragistics.Win.UltraWinSchedule.Printing

#Region "InfragisticsWinSchedule"

Public Class DateHeaderAreaUIElement
	Inherits UIElement

    ' Measures and positions the date header.
    '
    Friend Sub New(ByVal parent As UIElement)
        MyBase.New(parent)
    End Sub

    Friend ReadOnly Property PrintControl() As UltraSchedulePrintControl
        Get
            Return TryCast(Control, UltraSchedulePrintControl)
        End Get
    End Property
    Friend ReadOnly Property PrintDocument() As UltraSchedulePrintDocument
        Get
            Return PrintControl.PrintDocument
        End Get
    End Property

    Friend Property HeaderInfo() As DateHeaderInfo
        Get
            Return Me._headerInfo
        End Get
        Set(ByVal value As DateHeaderInfo)
            Me._headerInfo = value
        End Set
    End Property

    Private _headerInfo As DateHeaderInfo

    Private ReadOnly Property DateCaptionElement() As DateHeaderAreaDateUIElement
        Get
            If Nothing Is Me._dateCaptionElement Then
                Me._dateCaptionElement = New DateHeaderAreaDateUIElement(Me)
            End If
            Return Me._dateCaptionElement
        End Get
    End Property
    Private _dateCaptionElement As DateHeaderAreaDateUIElement

    Private ReadOnly Property DayCaptionElement() As DateHeaderDayNameUIElement
        Get
            If Nothing Is Me._dayCaptionElement Then
                Me._dayCaptionElement = New DateHeaderDayNameUIElement(Me)
            End If
            Return Me._dayCaptionElement
        End Get
    End Property
    Private _dayCaptionElement As DateHeaderDayNameUIElement

    Private ReadOnly Property MonthViewMultiElement() As ScheduleControlPlaceHolderUIElement
        Get
            If Nothing Is Me._monthViewMultiElement Then
                Me._monthViewMultiElement = New ScheduleControlPlaceHolderUIElement(Me, SchedulePlaceHolderType.MonthViewMultiDateHeader)
            End If
            Return Me._monthViewMultiElement
        End Get
    End Property
    Private _monthViewMultiElement As ScheduleControlPlaceHolderUIElement

    ''' <summary>
    ''' The border is always solid.
    ''' </summary>
    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
		Get
			Return UIElementBorderStyle.Solid
		End Get
	End Property

	Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
		' the print document has the logic to handle the backcolor being a
		' two color fill (along with bc2)
        ' 
        Me.PrintDocument.ResolveDateHeaderAreaAppearance(appearance, requestedProps)
	End Sub

    ''' <summary>
    ''' Layout order: first padding, then the small month calendar at the right edge, then the date
    ''' caption and the day caption stacked from the top. Each step narrows or shortens clientRect,
    ''' so later elements never overlap earlier ones.
    ''' </summary>
    Protected Overrides Sub PositionChildElements()
        Dim clientRect As Rectangle = Me.RectInsideBorders
        Dim info As DateHeaderInfo = Me._headerInfo

        ' if there is no headerinfo bail.
        '
        If Nothing Is info Then
            Return
        End If

        ' adjust for any padding
        '
        If info.HasPadding Then
            clientRect = info.Padding.AdjustRect(clientRect, False)
        End If

        ' Children are cleared and added again on each layout. The lazily created caption and
        ' calendar elements are the same instances each time.
        Me.ChildElements.Clear()

        ' is the monthviewmulti on the far right
        ' 
        If info.IncludeMonthViewMulti AndAlso info.DisplayMonthViewMulti Then
            ' The month calendar keeps its own size from info. Only its width is taken off
            ' clientRect, so the captions use the space to its left.
            Dim elementRect As New Rectangle(Point.Empty, info.MonthViewMultiSize)

            ' monthviewmulti is always right aligned and vertically centered
            ' 
            DrawUtility.AdjustHAlign(HAlign.Right, elementRect, clientRect)
            DrawUtility.AdjustVAlign(VAlign.Middle, elementRect, clientRect)

            Me.MonthViewMultiElement.Rect = elementRect
            Me.ChildElements.Add(Me.MonthViewMultiElement)

            ' reduce the client area
            '
            clientRect.Width -= elementRect.Width
        End If

        ' With captions off, only the month calendar can be shown.
        If info.DisplayDateCaptions = False Then
            Return
        End If

        ' now add the date caption...
        '
        If info.DateCaption IsNot Nothing Then
            Dim captionRectHeight As Integer = info.DateCaptionHeight
            Dim captionRect As New Rectangle(clientRect.Left, clientRect.Top, clientRect.Width, captionRectHeight)
            Me.DateCaptionElement.Rect = captionRect
            Me.DateCaptionElement.Text = info.DateCaption

            Me.DateCaptionElement.MultiLine = True

            Me.ChildElements.Add(Me.DateCaptionElement)

            ' reduce the client area
            '
            clientRect.Y += captionRectHeight
            clientRect.Height -= captionRectHeight
        End If

        If info.DayCaption IsNot Nothing Then
            Dim dayCaptionRectHeight As Integer = info.DayCaptionHeight

            Dim captionRect As New Rectangle(clientRect.Left, clientRect.Top, clientRect.Width, dayCaptionRectHeight)
            Me.DayCaptionElement.Rect = captionRect
            Me.DayCaptionElement.Text = info.DayCaption
            Me.ChildElements.Add(Me.DayCaptionElement)

            ' reduce the client area
            '
            clientRect.Y += dayCaptionRectHeight
            clientRect.Height -= dayCaptionRectHeight
        End If

    End Sub

End Class

Public Class DateHeaderDayNameUIElement
    Inherits TextUIElement


    Public Sub New(ByVal parent As DateHeaderAreaUIElement)
        MyBase.New(parent, String.Empty)
    End Sub

    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

        ' the print document has the logic to handle the backcolor being a
        ' two color fill (along with bc2)
        ' 
        DirectCast(Me.parentElement, DateHeaderAreaUIElement).PrintDocument.ResolveDateHeaderDayAppearance(appearance, requestedProps)

    End Sub
End Class

#End Region ' InfragisticsWinSchedule

#Region "ScheduleCommon"

''' <summary>
''' Used by print output to format date header captions with appropriate date representations.
''' </summary>
Partial Friend Class DateHeaderFormatManager
	Friend Sub New()

	End Sub

	''' <summary>
	''' Range captions are two lines, "start -" and then the end on the next line.
	''' DateHeaderAreaUIElement sets MultiLine on the caption element so both lines show. The
	''' Primary style always shows a single date.
	''' </summary>
	Friend Function GetDateCaption(ByVal captionStyle As DateHeaderCaptionStyle, ByVal section As DateHeaderSection, ByVal startDate As DateTime, ByVal endDate As DateTime,
								   ByVal calendarInfo As UltraCalendarInfo) As String
		Select Case section
			Case DateHeaderSection.Daily
				' For Daily caption style always return just the start date unless
				' in daterange caption style where we will return both start and end date
				Dim dailyFormat As String = Me.GetDateCaptionFormat(DateHeaderCaptionFormat.Daily)
				' Only the calendar day is compared, so a start and end on the same day with
				' different times give a single date.
				If startDate.Date <> endDate.Date AndAlso captionStyle <> DateHeaderCaptionStyle.Primary Then
					Return String.Format("{0} -" + ControlChars.CrLf + "{1}", FormatDate(dailyFormat, startDate, calendarInfo), FormatDate(dailyFormat, endDate, calendarInfo))
				End If

				Return FormatDate(dailyFormat, startDate, calendarInfo)
			Case DateHeaderSection.Weekly
				Dim weeklyFormat As String
				If startDate.Year = endDate.Year Then
					weeklyFormat = Me.GetDateCaptionFormat(DateHeaderCaptionFormat.WeeklyWithoutYear)
				Else
					weeklyFormat = Me.GetDateCaptionFormat(DateHeaderCaptionFormat.WeeklyWithYear)
				End If
				Select Case captionStyle
                    Case DateHeaderCaptionStyle.Primary
                        Return FormatDate(weeklyFormat, startDate, calendarInfo)
                    Case Else
                        Return String.Format("{0} -" + ControlChars.CrLf + "{1}", FormatDate(weeklyFormat, startDate, calendarInfo), FormatDate(weeklyFormat, endDate, calendarInfo))
                End Select

			Case DateHeaderSection.Monthly
				Dim monthlyFormat As String = Me.GetDateCaptionFormat(DateHeaderCaptionFormat.Monthly)

				' Month count across years, inclusive of both ends. Start month 11 of year Y and
				' end month 2 of year Y+1 give 2 + 12(Y+1) - (11 + 12Y) + 1 = 4. The same month in
				' the same year gives 1.
				Dim months As Integer = endDate.Month + 12 * endDate.Year - (startDate.Month + 12 * startDate.Year) + 1

                If months = 1 Then
                    ' If the months is = 1 then return the month caption of the start date, no need to get all of the
                    ' months
                    Return FormatDate(monthlyFormat, startDate, calendarInfo)
                End If

                ' primaryDates must hold at least one entry, because element 0 is read below.
                Dim primaryDates() As DateTime = Me.GetPrimaryMonths(startDate, endDate)

                ' just show the first month if we have a single primary date or if we're 
                ' only showing the primary date.
                ' 
                If primaryDates.Length = 1 OrElse captionStyle = DateHeaderCaptionStyle.Primary Then
                    Return FormatDate(monthlyFormat, primaryDates(0), calendarInfo)
                End If

                Return String.Format("{0} -" + ControlChars.CrLf + "{1}", FormatDate(monthlyFormat, primaryDates(0), calendarInfo), FormatDate(monthlyFormat, primaryDates(primaryDates.Length - 1), calendarInfo))
            ' Ranges are shown as start and end in month-year form. Primary shows only the start
            ' year.
            Case DateHeaderSection.Yearly
                ' Default and date range show both dates, primary just shows the first year.
                '
                If captionStyle <> DateHeaderCaptionStyle.Primary Then
                    Dim monthlyFormat As String = Me.GetDateCaptionFormat(DateHeaderCaptionFormat.Monthly)
                    Return String.Format("{0} -" + ControlChars.CrLf + "{1}", FormatDate(monthlyFormat, startDate, calendarInfo), FormatDate(monthlyFormat, endDate, calendarInfo))
                Else
                    Dim yearFormat As String = Me.GetDateCaptionFormat(DateHeaderCaptionFormat.Yearly)
                    Return FormatDate(yearFormat, startDate, calendarInfo)
                End If

		' CalendarDetails and any section not listed fall through to the daily caption below.
		Case DateHeaderSection.CalendarDetails
			Exit Select
		End Select

		' If we don't default this, some cases are returning an empty
		' string instead of a daily caption.
		'
		' determine which style to use for the caption
		Dim dailyFormatString As String = Me.GetDateCaptionFormat(DateHeaderCaptionFormat.Daily)

		' For Daily caption style always return just the start date unless
		' in daterange caption style where we will return both start and end date
		If startDate.Date <> endDate.Date AndAlso captionStyle <> DateHeaderCaptionStyle.Primary Then
			Return String.Format("{0} -" + ControlChars.CrLf + "{1}", FormatDate(dailyFormatString, startDate, calendarInfo), FormatDate(dailyFormatString, endDate, calendarInfo))
		End If

		Return FormatDate(dailyFormatString, startDate, calendarInfo)

	End Function

	''' <summary>
	''' Formats with 0 or 1 characters skip name substitution. A single-character .NET format string
	''' is a standard format specifier, not a custom pattern.
	''' </summary>
	Private Shared Function FormatDate(ByVal format As String, ByVal [date] As DateTime, ByVal calInfo As UltraCalendarInfo) As String
		' this method is invoked with a specific calInfo by the printing
		' engine.
		'

		If format IsNot Nothing AndAlso format.Length > 1 Then
			' If the string contains a month or weekday name give the end user a chance to replace the default
			' .net name with just about anything desired.  This method presumes the over all format string
			' contains an xxxx name if both the short an long are specified.  This is documented in the 
			' reference help.
			If format.IndexOf("MMM") >= 0 OrElse format.IndexOf("ddd") >= 0 Then
				' Find if we need a substitute month name.
				Dim resFormat As New System.Text.StringBuilder(format)
				' Month and weekday names from calendarInfo are put into the format only when at
				' least one of their long or short descriptions is non-empty. Otherwise the
				' culture's own names are kept.
				If format.IndexOf("MMM") >= 0 Then
					Dim monthInfo As MonthOfYear = calInfo.MonthsOfYear([date].Month)
					If monthInfo.LongDescription IsNot Nothing AndAlso Not monthInfo.LongDescription.Length = 0 OrElse monthInfo.ShortDescription IsNot Nothing AndAlso Not monthInfo.ShortDescription.Length = 0 Then
						resFormat.Replace("MMMM", QuoteFormatLiteral(monthInfo.LongDescriptionResolved))
						resFormat.Replace("MMM", QuoteFormatLiteral(monthInfo.ShortDescriptionResolved))
					End If
				End If
				' Find if we need a substitute weekday name
				If format.IndexOf("ddd") >= 0 Then
					Dim dayInfo As DayOfWeek = calInfo.DaysOfWeek([date].DayOfWeek)
					If dayInfo.LongDescription IsNot Nothing AndAlso Not dayInfo.LongDescription.Length = 0 OrElse dayInfo.ShortDescription IsNot Nothing AndAlso Not dayInfo.ShortDescription.Length = 0 Then
						resFormat.Replace("dddd", QuoteFormatLiteral(dayInfo.LongDescriptionResolved))
						resFormat.Replace("ddd", QuoteFormatLiteral(dayInfo.ShortDescriptionResolved))
					End If
				End If
				' ToString runs with the current culture. Only the tokens replaced above change
				' the output.
				Return [date].ToString(resFormat.ToString())
			End If
		End If
		Return [date].ToString(format)
	End Function

	Private Shared Function QuoteFormatLiteral(ByVal text As String) As String
		If String.IsNullOrEmpty(text) Then
			Return String.Empty
		End If
		Return "'" & text.Replace("\", "\\").Replace("'", "\'") & "'"
	End Function


	''' <summary>
	''' Returns the short format for a caption style and caches it per style. Repeated calls under
	''' the same culture pattern return the cached string and do not run the regex.
	''' </summary>
	Private Function GetDateCaptionFormat(ByVal style As DateHeaderCaptionFormat) As String

		' Get the current format string.
		Dim currentFormat As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.LongDatePattern
		Dim result As String = Nothing

		' If the format being used for I8N has changed since we last generated 
		' the print date stings then clear all of the cached date strings and use
		' the new format as a base for generating the new print date strings.
		If Me.lastLongDateFormat <> currentFormat Then
			Me.lastLongDateFormat = currentFormat
			Me.ClearCachedStrings()
		Else
			result = Me.GetCachedString(style)
		End If

		' if we haven't already created a format then create one now and save a copy
		' for the next time.
		If result Is Nothing Then
			result = Me.CreateDateHeaderFormat(style)
			Me.SetCachedString(style, result)
		End If


		Return result
	End Function

	Private Function CreateDateHeaderFormat(ByVal style As DateHeaderCaptionFormat) As String
		' The regex is built once for each manager and reused for every style.
		If Me.regex Is Nothing Then
			Me.regex = New System.Text.RegularExpressions.Regex(pattern, System.Text.RegularExpressions.RegexOptions.Compiled Or System.Text.RegularExpressions.RegexOptions.ExplicitCapture)
		End If

		Dim removeDay As Boolean = False
		Dim removeDayName As Boolean = False
		Dim removeYear As Boolean = False
		Dim removeMonth As Boolean = False
		Dim removeEra As Boolean = False

		Select Case style
			Case DateHeaderCaptionFormat.Daily
				' remove the day name under all 
				' circumstances
				removeDayName = True
			Case DateHeaderCaptionFormat.WeeklyWithYear
				' remove the day name under all 
				' circumstances
				removeDayName = True
			Case DateHeaderCaptionFormat.WeeklyWithoutYear
				' remove the day name and year
				' under all circumstances
				removeDayName = True
				removeYear = True
				removeEra = True
			Case DateHeaderCaptionFormat.Monthly
				' keep the month and year
				removeDayName = True
				removeDay = True
				removeEra = True
			Case DateHeaderCaptionFormat.Yearly
				' only keep the year
				removeDayName = True
				removeDay = True
				removeMonth = True
				removeEra = True
		End Select

        ' Uses lastLongDateFormat rather than reading the culture again. GetDateCaptionFormat sets
        ' that field before calling here, so the cached string and the pattern it came from always
        ' match.
        Return CreateDateHeaderFormatHelper(regex, lastLongDateFormat, removeDay, removeDayName, removeYear, removeMonth, removeEra)
	End Function

	''' <summary>
	''' Builds a shorter format from the long date pattern by dropping the parts the flags remove. A
	''' kept part is written with the literals just before it. Literals right after a removed part
	''' are skipped up to the next kept part. With "dddd, MMMM d, yyyy", Daily gives "MMMM d, yyyy",
	''' Monthly gives "MMMM yyyy" and Yearly gives "yyyy". If no part is kept, the result is an
	''' empty string.
	''' </summary>
	Private Shared Function CreateDateHeaderFormatHelper(ByVal r As System.Text.RegularExpressions.Regex, ByVal input As String, ByVal removeDay As Boolean, ByVal removeDayName As Boolean, ByVal removeYear As Boolean, ByVal removeMonth As Boolean, ByVal removeEra As Boolean) As String
		' the general strategy for building the string is to first execute the regex
		' on the input, which will result in a series of matches about the
		' date input format string. for example, it will match "dddd" as the dayname
		' or "dd" as a day format match. the parts that are kept are written to a
		' stringbuilder. literals and separators that follow a removed part are
		' dropped, and literals between kept parts are written out as they are.
		' if no part is kept, an empty string is returned.
		'
		Dim matches As System.Text.RegularExpressions.MatchCollection = r.Matches(input)

		Dim output As New System.Text.StringBuilder(input.Length)
		Dim nonLiteralStartIndex As Integer = -1
		Dim nonLiteralEndIndex As Integer = -1
		Dim lastContentEnd As Integer = -1
		Dim processingLiterals As Boolean = False
		Dim haveGoodMatch As Boolean = False

		For Each match As System.Text.RegularExpressions.Match In matches
			Dim value As String = match.Value
            Dim groupName As String = GroupNameFromMatch(r, match)

            Select Case groupName
                Case "year", "month", "era", "day", "dayname"
                    ' have we found a match for the appropriate type?
                    Dim include As Boolean = False

                    Select Case groupName
                        Case "year"
                            include = removeYear = False
                        Case "month"
                            include = removeMonth = False
                        Case "era"
                            include = removeEra = False
                        Case "day"
                            include = removeDay = False
                        Case "dayname"
                            include = removeDayName = False
                    End Select

                    If include Then
                        ' add a space if the last content ends right where
                        ' we are appending the new value
                        If lastContentEnd = output.Length Then
                            ' When two kept parts would touch, a space goes between them. This
                            ' happens when the literals between them were skipped, so the parts do
                            ' not run together.
                            output.Append(" "c)
                        End If

                        Dim v As Integer = output.Length

                        ' flush out the output
                        output.Append(match.Value)

                        ' take note of the end of the content so far
                        lastContentEnd = output.Length

                        ' reset the literal state and remembered non-literal values
                        ' and also note that we have a good match so far
                        nonLiteralStartIndex = -1
                        nonLiteralEndIndex = -1
                        processingLiterals = False
                        haveGoodMatch = True

                        Continue For
                    End If

                    ' the part is removed. if literals were written since the last
                    ' kept part and we are already skipping literals, or they start
                    ' with a quoted space, remove them from the output.
                    '
                    If nonLiteralStartIndex >= 0 Then
                        ' Pending literals are those written since the last kept part. They are
                        ' cut from the output when literals are already being skipped, or when
                        ' they begin with a quoted space. Otherwise they stay as a separator. In
                        ' "MMMM d, yyyy" with the day removed, the " " after MMMM stays, so the
                        ' result is "MMMM yyyy".
                        If processingLiterals OrElse (nonLiteralEndIndex - nonLiteralStartIndex) > 1 AndAlso output.Chars(nonLiteralStartIndex) = "'"c AndAlso output.Chars(nonLiteralStartIndex + 1) = " "c Then
                            output.Remove(nonLiteralStartIndex, output.Length - nonLiteralStartIndex)
                        Else
                            ' otherwise reset the non-literal values
                            nonLiteralStartIndex = -1
                            nonLiteralEndIndex = -1
                        End If
                    End If

                    ' skip the literals that follow a removed part
                    processingLiterals = True
                Case "separator", "whitespace", "other", "literals"
                    ' we have a literal
                    If Not processingLiterals Then
                        ' remember the start of those literal characters
                        If nonLiteralStartIndex = -1 Then
                            nonLiteralStartIndex = output.Length
                        End If
                        ' just append the literal to the output
                        output.Append(match.Value)

                        ' remember where the appended literals end
                        nonLiteralEndIndex = output.Length
                    End If
            End Select
        Next

        If Not haveGoodMatch Then
            Return String.Empty
        End If

		Return output.ToString()

	End Function

	Private Sub ClearCachedStrings()
		Me.cachedDailyFormat = Nothing
		Me.cachedWeeklyWithYearFormat = Nothing
		Me.cachedWeeklyNoYearFormat = Nothing
		Me.cachedMonthlyFormat = Nothing
		Me.cachedYearlyFormat = Nothing
	End Sub

	''' <summary>
	''' An unlisted style reads the daily cache. SetCachedString writes to the same slot, so the two
	''' stay paired.
	''' </summary>
	Private Function GetCachedString(ByVal style As DateHeaderCaptionFormat) As String
		Select Case style
			Case DateHeaderCaptionFormat.Daily
				Return Me.cachedDailyFormat
			Case DateHeaderCaptionFormat.WeeklyWithYear
				Return Me.cachedWeeklyWithYearFormat
			Case DateHeaderCaptionFormat.WeeklyWithoutYear
				Return Me.cachedWeeklyNoYearFormat
			Case DateHeaderCaptionFormat.Monthly
				Return Me.cachedMonthlyFormat
			Case DateHeaderCaptionFormat.Yearly
				Return Me.cachedYearlyFormat
		End Select

		Return Me.cachedDailyFormat
	End Function
	Private Sub SetCachedString(ByVal style As DateHeaderCaptionFormat, ByVal value As String)
		Select Case style
			Case DateHeaderCaptionFormat.Daily
				Me.cachedDailyFormat = value
			Case DateHeaderCaptionFormat.WeeklyWithYear
				Me.cachedWeeklyWithYearFormat = value
			Case DateHeaderCaptionFormat.WeeklyWithoutYear
				Me.cachedWeeklyNoYearFormat = value
			Case DateHeaderCaptionFormat.Monthly
				Me.cachedMonthlyFormat = value
			Case DateHeaderCaptionFormat.Yearly
				Me.cachedYearlyFormat = value
			Case Else
				Me.cachedDailyFormat = value
		End Select
	End Sub

	''' <summary>
	''' Group 0 is the whole match and is skipped by the type test. With ExplicitCapture the unnamed
	''' inner parentheses capture nothing, so the first successful group left is the named
	''' alternative that matched. An empty string means no named group succeeded, and the Select
	''' below ignores that token.
	''' </summary>
	Private Shared Function GroupNameFromMatch(ByVal regex As System.Text.RegularExpressions.Regex, ByVal match As System.Text.RegularExpressions.Match) As String
		For i As Integer = 0 To match.Groups.Count - 1
			Dim g As System.Text.RegularExpressions.Group = match.Groups(i)
			If g.Success AndAlso Not (g.GetType() Is GetType(System.Text.RegularExpressions.Match)) Then
				Return regex.GroupNameFromNumber(i)
			End If
		Next

		Return String.Empty
	End Function

	Private Enum DateHeaderCaptionFormat
		Daily
		WeeklyWithYear
		WeeklyWithoutYear
		Monthly
		Yearly
	End Enum 'DateHeaderCaptionFormat

	Private cachedDailyFormat As String
	Private cachedWeeklyWithYearFormat As String
	Private cachedWeeklyNoYearFormat As String
	Private cachedMonthlyFormat As String
	Private cachedYearlyFormat As String

	Private lastLongDateFormat As String

	''' <summary>
	''' The order of the alternatives matters. Quoted literals are tried first so their contents are
	''' never split into date parts. dayname (3 or more d) comes before day (1 or 2 d) so "dddd" is
	''' one dayname match and not two day matches. "other" excludes ' M d g y so those always start
	''' a token of their own. A single g or an unclosed quote matches no alternative, so it is
	''' dropped from the output.
	''' </summary>
	Private Const pattern As String = "(?<literals>('[^']*'))|" + "(?<year>[y]+)|" + "(?<month>[M]+)|" + "(?<era>gg)|" + "(?<dayname>d{3,})|" + "(?<day>(d{1,2}))|" + "(?<separator>[/,.]+)|" + "(?<whitespace>[\f\n\r\t\v\x85\p{Z}]+)|" + "(?<other>[^\f\n\r\t\v\x85\p{Z}'Mdgy]+)" ' group - other 
	Private regex As System.Text.RegularExpressions.Regex
End Class

#End Region ' ScheduleCommon

#Region "DayView"

''' <summary>
''' EventArgs used to expose the control that needs to be initialized
''' in the InitializeDayView event.
''' </summary>
Public Class InitializeDayViewEventArgs
	Inherits EventArgs
	''' <summary>
	''' The Control property returns the day view passed in here.
	''' </summary>
	Public Sub New(ByVal dayView As UltraDayView)
		Me.dayView = dayView
	End Sub

	Public ReadOnly Property Control() As UltraDayView
		Get
			Return dayView
		End Get
	End Property

	Private dayView As UltraDayView

End Class

#End Region ' DayView

#Region "WeekView"

''' <summary>
''' EventArgs used to expose the control that needs to be initialized
''' in the InitializeWeekView event.
''' </summary>
Public Class InitializeWeekViewEventArgs
	Inherits EventArgs
	Public Sub New(ByVal dayView As UltraWeekView)
		Me.dayView = dayView
	End Sub

	Public ReadOnly Property Control() As UltraWeekView
		Get
			Return dayView
		End Get
	End Property

	Private dayView As UltraWeekView

End Class

#End Region ' WeekView

#Region "MonthViewSingle"

''' <summary>
''' EventArgs used to expose the control that needs to be initialized
''' in the InitializeMonthView event.
''' </summary>
Public Class InitializeMonthViewSingleEventArgs
	Inherits EventArgs
	Public Sub New(ByVal dayView As UltraMonthViewSingle)
		Me.dayView = dayView
	End Sub

	Public ReadOnly Property Control() As UltraMonthViewSingle
		Get
			Return dayView
		End Get
	End Property

	Private dayView As UltraMonthViewSingle

End Class

#End Region ' MonthViewSingle

#Region "MonthViewMulti"

''' <summary>
''' EventArgs used to expose the control that needs to be initialized
''' in the InitializeMonthView event.
''' </summary>
Public Class InitializeMonthViewMultiEventArgs
	Inherits EventArgs
	Public Sub New(ByVal dayView As UltraMonthViewMulti)
		Me.dayView = dayView
	End Sub

	Public ReadOnly Property Control() As UltraMonthViewMulti
		Get
			Return dayView
		End Get
	End Property

	Private dayView As UltraMonthViewMulti

End Class

#End Region ' MonthViewMulti

#Region "General Printing"

#Region "MemoFieldDescriptionUIElement Class"

Public Class MemoFieldDescriptionUIElement
	Inherits TextUIElement

	Public Sub New(ByVal parent As MemoItemUIElement)
		MyBase.New(parent, String.Empty)

		Me.WrapText = True
		Me.MultiLine = True
	End Sub

	Private ReadOnly Property PrintControl() As UltraSchedulePrintControl
		Get
			Return TryCast(Me.Control, UltraSchedulePrintControl)
		End Get
	End Property

    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Me.PrintControl.PrintDocument.ResolveMemoFieldValueAppearance(appearance, requestedProps)
    End Sub

End Class

#End Region ' MemoFieldDescriptionUIElement Class

#Region "MemoFieldLabelUIElement Class"

Public Class MemoFieldLabelUIElement
	Inherits TextUIElement

	Public Sub New(ByVal parent As MemoItemUIElement)
		MyBase.New(parent, String.Empty)
	End Sub



	Private ReadOnly Property PrintControl() As UltraSchedulePrintControl
		Get
			Return TryCast(Me.Control, UltraSchedulePrintControl)
		End Get
	End Property

    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Me.PrintControl.PrintDocument.ResolveMemoFieldLabelAppearance(appearance, requestedProps)
    End Sub

End Class

#End Region ' MemoFieldLabelUIElement Class

#Region "MemoFieldValueUIElement Class"

Public Class MemoFieldValueUIElement
	Inherits TextUIElement

	Public Sub New(ByVal parent As MemoItemUIElement)
		MyBase.New(parent, String.Empty)

		Me.WrapText = True
		Me.MultiLine = True
	End Sub

	Private ReadOnly Property PrintControl() As UltraSchedulePrintControl
		Get
			Return TryCast(Me.Control, UltraSchedulePrintControl)
		End Get
	End Property

    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Me.PrintControl.PrintDocument.ResolveMemoFieldValueAppearance(appearance, requestedProps)
    End Sub

End Class

#End Region ' MemoFieldValueUIElement Class

#Region "MemoItemUIElement Class"

Public Class MemoItemUIElement
	Inherits UIElement


	Friend Sub New(ByVal parent As SchedulePrintControlUIElement)
		MyBase.New(parent)
	End Sub

    Private _memoItem As MemoItem = Nothing

	Public ReadOnly Property Appointment() As Appointment
		Get
			If Me._memoItem Is Nothing Then
				Return Nothing
			End If

			Return Me._memoItem.Appointment
		End Get
	End Property

    Friend Sub Initialize(ByVal item As MemoItem)
        Me._memoItem = item
        Me.PrimaryContext = If(item Is Nothing, Nothing, item.Appointment)
    End Sub

	Private Function PositionLabelAndValueElements(ByVal oldElements As UIElementsCollection, ByVal label As String, ByVal value As String, ByVal labelWidth As Integer, ByVal valueWidth As Integer,
												   ByVal height As Integer, ByVal workRect As Rectangle) As Rectangle


		' create a label element
		Dim labelElement As MemoFieldLabelUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(MemoFieldLabelUIElement), True), MemoFieldLabelUIElement)
		If Nothing Is labelElement Then
			labelElement = New MemoFieldLabelUIElement(Me)
        End If
        labelElement.Text = label
        labelElement.Rect = New Rectangle(workRect.X, workRect.Y, labelWidth, height)
        Me.ChildElements.Add(labelElement)

        ' create a 2nd text element
        Dim valueElement As MemoFieldValueUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(MemoFieldValueUIElement), True), MemoFieldValueUIElement)
		If Nothing Is valueElement Then
			valueElement = New MemoFieldValueUIElement(Me)
		End If

		valueElement.Text = value
		' The value starts 5 pixels after the label column. Its width is the rest of the row. With
		' width 500 and label width 100, the value is at X+105 and is 395 wide.
		valueElement.Rect = New Rectangle(workRect.X + labelWidth + 5, workRect.Y, valueWidth, height)
		Me.ChildElements.Add(valueElement)

		' Each call moves the remaining area down by the row height. Callers must use the returned
		' rectangle for the next row.
		workRect.Height -= height
		workRect.Y += height

		Return workRect
	End Function ' PositionLabelAndValueElements

	Protected Overrides Sub PositionChildElements()
		' The old child list is set aside so elements of each type can be reused from it. New
		' elements are created only when none is found.
		Dim oldElements As UIElementsCollection = Me.childElementsCollection
		Me.childElementsCollection = Nothing
		Me.ChildElements.Clear()

		' if there is no memo item, then there is nothing to draw.
		Dim currentItem As MemoItem = Me._memoItem
		If Nothing Is currentItem Then
			Return
		End If

		' Get the area inside the borders.
		Dim workRect As Rectangle = Me.RectInsideBorders

		' get the label column width
		Dim labelWidth As Integer = currentItem.LabelColumnWidth
		' add a small margin between labels and values.
		Dim valueTextWidth As Integer = workRect.Width - (labelWidth + 5)

		' If we have enough room to show the title area, then show it.
		If currentItem.TitleHeight > 0 Then
			Dim titleElement As MemoTitleUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(MemoTitleUIElement), True), MemoTitleUIElement)
			If Nothing Is titleElement Then
				titleElement = New MemoTitleUIElement(Me)
            End If

            titleElement.Text = currentItem.OwnerName
            titleElement.Rect = New Rectangle(workRect.X, workRect.Y, workRect.Width, currentItem.TitleHeight)
            Me.ChildElements.Add(titleElement)

            ' Deduct the space taken up by the title area from the workingRect.
            ' Subtract an extra 15 pixels so there is a gap between the title and the rest
            ' of the stuff.
            '  
            workRect.Height -= currentItem.TitleHeight + 15
            workRect.Y += currentItem.TitleHeight + 15
        End If

        ' Each of the following blocks share a common pattern. PositionLabelAndValueElements
        ' is responsible for creating and positioning the label and value elements.
        ' In each conditional block, we call this method with the appropriate
        ' label and value, and it adjusts the workRect.Y and workRect.Height
        ' by the height of the element(s) just positioned.
        '
        If currentItem.SubjectHeight > 0 Then
            workRect = Me.PositionLabelAndValueElements(oldElements, SR.GetString("PrintMemoLabel_Subject"), currentItem.Subject,
                                                         labelWidth, valueTextWidth, currentItem.SubjectHeight, workRect)
        End If

        If currentItem.LocationHeight > 0 Then
            workRect = Me.PositionLabelAndValueElements(oldElements, SR.GetString("PrintMemoLabel_Location"), currentItem.Location,
                                                         labelWidth, valueTextWidth, currentItem.LocationHeight, workRect)
        End If

        ' A 15 pixel gap follows a group only if at least one field in that group was shown.
        ' Hidden groups add no empty space.
        If currentItem.LocationHeight > 0 OrElse currentItem.SubjectHeight > 0 Then
            workRect.Height -= 15
            workRect.Y += 15
        End If

        If currentItem.StartHeight > 0 Then
            workRect = Me.PositionLabelAndValueElements(oldElements, SR.GetString("PrintMemoLabel_Start"), currentItem.Start,
                                                         labelWidth, valueTextWidth, currentItem.StartHeight, workRect)
        End If

        If currentItem.EndHeight > 0 Then
            workRect = Me.PositionLabelAndValueElements(oldElements, SR.GetString("PrintMemoLabel_End"), currentItem.[End],
                                                         labelWidth, valueTextWidth, currentItem.EndHeight, workRect)
        End If

        If currentItem.StartHeight > 0 OrElse currentItem.EndHeight > 0 Then
            workRect.Height -= 15
            workRect.Y += 15
        End If

        If currentItem.RecurrenceHeight > 0 Then
            workRect = Me.PositionLabelAndValueElements(oldElements, SR.GetString("PrintMemoLabel_Recurrence"), currentItem.Recurrence,
                                                         labelWidth, valueTextWidth, currentItem.RecurrenceHeight, workRect)
        End If

        If currentItem.RecurrencePatternHeight > 0 Then
            workRect = Me.PositionLabelAndValueElements(oldElements, SR.GetString("PrintMemoLabel_RecurrencePattern"), currentItem.RecurrencePattern,
                                                        labelWidth, valueTextWidth, currentItem.RecurrencePatternHeight, workRect)
        End If

        If currentItem.RecurrenceHeight > 0 OrElse currentItem.RecurrencePatternHeight > 0 Then
            workRect.Height -= 15
            workRect.Y += 15
        End If

        If currentItem.DescriptionHeight > 0 Then
            Dim descriptionElement As MemoFieldDescriptionUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(MemoFieldDescriptionUIElement), True), MemoFieldDescriptionUIElement)
            If Nothing Is descriptionElement Then
                descriptionElement = New MemoFieldDescriptionUIElement(Me)
            End If

            descriptionElement.Text = currentItem.Description
            ' The description has its own height. It sits below the last field shown and uses the
            ' full width, with no label column.
            descriptionElement.Rect = New Rectangle(workRect.X, workRect.Y, workRect.Width, currentItem.DescriptionHeight)
            Me.ChildElements.Add(descriptionElement)
        End If

    End Sub	' PositionChildElements

End Class

#End Region ' MemoItemUIElement Class

#Region "MemoTitleUIElement Class"

Public Class MemoTitleUIElement
	Inherits TextUIElement

	Public Sub New(ByVal parent As MemoItemUIElement)
		MyBase.New(parent, String.Empty)
    End Sub


    Private ReadOnly Property PrintControl() As UltraSchedulePrintControl
        Get
            Return TryCast(Me.Control, UltraSchedulePrintControl)
        End Get
    End Property


    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Me.PrintControl.PrintDocument.ResolveMemoTitleAppearance(appearance, requestedProps)
    End Sub

    ''' <summary>
    ''' The border is drawn as a filled bar 4 pixels high along the bottom edge, in the border
    ''' color. The back color fill is used, so the bar follows the document's print color style.
    ''' </summary>
    Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
        ' draw the border as a bar along the bottom of the title.
        Dim borderRect As Rectangle = Me.Rect
        borderRect.Y += borderRect.Height - 4
        borderRect.Height = 4

        Dim borderAppearance As New AppearanceData()
        borderAppearance.BackColor = drawParams.AppearanceData.BorderColor
        Dim invalidRect As Rectangle = Rectangle.Intersect(borderRect, drawParams.InvalidRect)
        DrawUtility.DrawBackColor(drawParams.ControlElement.Control, drawParams.Graphics, borderAppearance, borderRect, invalidRect, True, drawParams.AlphaBlendMode, DirectCast(drawParams.ControlElement.Control, UltraSchedulePrintControl).PrintDocument.PrintColorStyle)
    End Sub


    ''' <summary>
    ''' Excludes the 4 pixel bar, so the title text is never drawn over it. A 30 pixel high title
    ''' shows text in the top 26 pixels.
    ''' </summary>
    Public Overrides ReadOnly Property RectInsideBorders() As Rectangle
        Get
            Dim insideRect As Rectangle = Me.Rect
            insideRect.Height -= 4
            Return insideRect
        End Get
    End Property
End Class

#End Region ' MemoTitleUIElement Class

#End Region ' General Printing

#Region "NotesArea"

#Region "NotesAreaHeaderUIElement"

Public Class NotesAreaHeaderUIElement
    Inherits TextUIElement

    Friend Const NotesAreaHeaderBorderHeight As Integer = 1

    Public Sub New(ByVal parent As UIElement, ByVal text As String)
        MyBase.New(parent, text)
    End Sub

    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Dim schedulePrintControl As UltraSchedulePrintControl = TryCast(Me.Control, UltraSchedulePrintControl)

        If schedulePrintControl IsNot Nothing Then
            ' We don't need to check requestedProps here since the
            ' print document resolves all values.
            '
            schedulePrintControl.PrintDocument.ResolveNotesAreaHeaderAppearance(appearance, requestedProps)
        End If
    End Sub

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.Solid
        End Get
    End Property

    ''' <summary>
    ''' Only the bottom edge is drawn. This gives a single rule under the header.
    ''' </summary>
    Public Overrides ReadOnly Property BorderSides() As Border3DSide
        Get
            Return Border3DSide.Bottom
        End Get
    End Property

    Protected Overrides ReadOnly Property DrawsBackColor() As Boolean
        Get
            Return True
        End Get
    End Property
End Class

#End Region ' NotesAreaHeaderUIElement

#Region "NotesAreaUIElement"

Public Class NotesAreaUIElement
    Inherits UIElement


    Public Sub New(ByVal parent As UIElement)
        MyBase.New(parent)
    End Sub

    Public Property DrawLines() As Boolean
        Get
            Return _drawLines
        End Get
        Set(ByVal value As Boolean)
            _drawLines = value
        End Set
    End Property

    Private _drawLines As Boolean

    Private ReadOnly Property TextElement() As TextUIElement
        Get
            If Nothing Is Me._textElement Then
                _textElement = New NotesAreaHeaderUIElement(Me, SR.GetString("PrintNotesAreaHeader"))
            End If
            Return Me._textElement
        End Get
    End Property
    Private _textElement As TextUIElement

    Private ReadOnly Property PrintControl() As UltraSchedulePrintControl
        Get
            Return TryCast(Me.Control, UltraSchedulePrintControl)
        End Get
    End Property


    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.Solid
        End Get
    End Property

    Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
        MyBase.DrawBorders(drawParams)

        ' if we are not displaying notes lines, then bail.
        '
        If DrawLines = False Then
            Return
        End If

        ' The height of "Wj" covers both a tall capital and a descender, which gives a full text
        ' row. The extra pixel leaves a gap between rows. PositionChildElements uses the same
        ' formula, so the header row and the ruled rows line up.
        Dim singleTextRowHeight As Integer = Size.Ceiling(DrawUtility.MeasureString(drawParams.Graphics, "Wj", drawParams.Font)).Height
        ' Added 1 to the line spacing
        '
        singleTextRowHeight += 1

        Dim linesRect As Rectangle = Me.RectInsideBorders
        Dim lineBorderStyle As UIElementBorderStyle = Me.BorderStyle
        Dim textRect As Rectangle


        ' Don't draw the lines in the header element region.
        '
        If Me.ChildElements.Contains(Me.TextElement) Then
            textRect = Me.TextElement.Rect
            ' Lines start below the header only when the header is at the top of the area.
            ' Otherwise they start at the top.
            If textRect.Top = linesRect.Top Then
                linesRect.Y += textRect.Height
                linesRect.Height -= textRect.Height
            End If
        End If

        ' draw a line under each full row of text that fits
        '
        Dim lineRect As New Rectangle(linesRect.Left, linesRect.Top, linesRect.Width, singleTextRowHeight)
        ' A line is drawn only under a full row that ends strictly above the bottom. With an
        ' inside height of 100 and a row height of 17, lines are drawn at 17, 34, 51, 68 and 85,
        ' and the row ending at 102 is left out.
        Do While linesRect.Bottom > lineRect.Bottom
            drawParams.DrawBorders(lineBorderStyle, Border3DSide.Bottom, Color.Black, lineRect, drawParams.InvalidRect)

            lineRect.Y += singleTextRowHeight
        Loop

    End Sub

    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        ' the print document has the logic to handle the backcolor being a
        ' two color fill (along with bc2)
        ' 
        Me.PrintControl.PrintDocument.ResolveNotesAreaAppearance(appearance, requestedProps)

    End Sub

    ''' <summary>
    ''' The only child is the header text in the top row. The ruled lines are drawn in DrawBorders
    ''' and are not child elements.
    ''' </summary>
    Protected Overrides Sub PositionChildElements()

        ' -----------------------------------------------
        ' Part 1: Initializations
        ' -----------------------------------------------
        ' Initialize some objects we'll need.
        '
        Dim workRect As Rectangle

        ' get a reference to the print control
        '
        Dim schedulePrintControl As UltraSchedulePrintControl = Me.PrintControl

        ' -----------------------------------------------
        ' Part 2: Calculate element rects that we need
        ' -----------------------------------------------
        ' Empty out our existing children array.
        '   
        Me.ChildElements.Clear()

        ' Get the space that we have to work with; just inside our border
        '
        workRect = Me.RectInsideBorders

        ' -----------------------------------------------
        ' Part 3:  Add elements to the child elements array
        '          in the order they should be painted
        ' -----------------------------------------------
        ' Add the text that occupies the top line of the area.
        '
        ' compute the height of one line of text.
        Dim singleTextRowHeight As Integer = Size.Ceiling(DrawUtility.MeasureString(schedulePrintControl.PrintDocument.GetMeasurementGraphics(), "Wj", schedulePrintControl.Font)).Height
        ' Added 1 to the line spacing
        '
        singleTextRowHeight += 1

        ' Create a rect for the text area and set it to be the element's rect.
        '
        Dim textAreaTextRect As New Rectangle(workRect.Left, workRect.Top, workRect.Width, singleTextRowHeight)
        Me.TextElement.Rect = textAreaTextRect
        Me.ChildElements.Add(Me.TextElement)
    End Sub

End Class

#End Region ' NotesAreaUIElement

#End Region ' NotesArea

End Namespace
