#Region "Imports"

Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Win

#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle

	''' <summary>
	''' UIElement that represents the area in which the DayOfWeekHeaderUIElements are stored on a UltraMonthViewSingle (within the MonthViewSingleColUIElement).
	''' </summary>
	Public Class DayOfWeekHeaderAreaUIElement
		Inherits UIElement


		''' <summary>
		''' Initializes a new instance of the DayOfWeekHeaderAreaUIElement. 
		''' </summary>
		''' <param name="parent">The parent element on which the DayOfWeekHeaderAreaUIElement will be displayed.</param>
		Public Sub New(ByVal parent As UIElement)
			MyBase.New(parent)
		End Sub

		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
			' Don't want to draw the background.
		End Sub

		''' <summary>
		''' Header elements are rebuilt from scratch on every layout, not reused.
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			' Clear out list of current elements.
			If childElementsCollection IsNot Nothing Then
				childElementsCollection.Clear()
			End If

			Me.AddDayOfWeekHeaderUIElements()
		End Sub

		Private Sub AddDayOfWeekHeaderUIElements()
			Dim monthView As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)

			Dim visibleHeaderCount As Integer = monthView.GetNumberOfVisibleHeaders()

			' With no visible headers nothing is laid out. This also keeps the width division
			' below from dividing by zero.
			If visibleHeaderCount < 1 Then
				Return
			End If

			Dim rect As Rectangle = Me.RectInsideBorders
			Dim height As Integer = rect.Height


			'Get the first visible day of the week
			Dim firstDOW As System.DayOfWeek = monthView.GetFirstVisibleDayAsDateTime().DayOfWeek

			' If the first visible date's weekday has no DayOfWeek entry, no headers are added.
			Dim visibleDay As DayOfWeek = monthView.CalendarInfo.DaysOfWeek(CType(firstDOW, DayOfWeekEnum))

			If visibleDay Is Nothing Then
				Exit Sub
			End If

			'With weekend days being compressed, we don't necessarily want to start the WeekDayHeader text with Saturdy
			If monthView.InternalGetWeekendDisplayStyle() = WeekendDisplayStyleEnum.Compressed AndAlso _
				(visibleDay.DayOfTheWeek = DayOfWeekEnum.Saturday OrElse visibleDay.DayOfTheWeek = DayOfWeekEnum.Sunday) Then

				Dim dayIndex As Integer
				For dayIndex = 1 To 6
					visibleDay = monthView.CalendarInfo.DaysOfWeek(CType(dayIndex, DayOfWeekEnum))

					If monthView.IsDayOfWeekVisible(visibleDay) Then
						Exit For
					End If
				Next
			End If

			Dim x As Integer = rect.Left
			' loopHeaderCount keeps the full count so the loop walks every position.
			' visibleHeaderCount is narrowed to the half shown.
			Dim loopHeaderCount As Integer = visibleHeaderCount
			Dim loopFirstVisible As Integer = 0
			Dim loopLastVisible As Integer = visibleHeaderCount - 1
			Select Case (monthView.WeekDisplayMode)
				Case WeekDisplayMode.AllVisibleDays
					Exit Select
				Case WeekDisplayMode.FirstHalf
					If visibleHeaderCount > 1 Then
						loopFirstVisible = 0
						' With 7 headers, FirstHalf shows positions 0 to 2 and SecondHalf shows 7
						' - 3 = 4 to 6. With an odd count, the middle position is in neither half.
						loopLastVisible = (visibleHeaderCount \ 2) - 1
						visibleHeaderCount = loopLastVisible - loopFirstVisible + 1
					End If
					Exit Select
				Case WeekDisplayMode.SecondHalf
					If visibleHeaderCount > 1 Then
						loopFirstVisible = visibleHeaderCount - (visibleHeaderCount \ 2)
						loopLastVisible = visibleHeaderCount - 1
						visibleHeaderCount = loopLastVisible - loopFirstVisible + 1
					End If
					Exit Select
			End Select

			Dim weekAreaWidth As Integer = monthView.GetPreWeekAreaWidth()
			' Equals (rect.Width - weekAreaWidth) \ visibleHeaderCount. For example, 700 and 20
			' over 7 give 6800 \ 7 = 971, then 97.
			Dim width As Integer = (rect.Width - weekAreaWidth) * 10 \ visibleHeaderCount
			width \= 10
			Dim remainingWidth As Integer = rect.Width

			Dim i As Integer = 0
			Do While i < loopHeaderCount
				If i >= loopFirstVisible AndAlso i <= loopLastVisible Then
					' The last header shown takes what is left of the full rect.Width, absorbing
					' rounding. For example, with 700, 20 and 7 headers: 117 + 5 × 97 = 602, so
					' the last gets 98.
					If i = loopLastVisible Then
						' if it's last, give it the remaining width
						width = remainingWidth
					End If

					Dim headerElement As New DayOfWeekHeaderUIElement(Me, visibleDay, i)

					' if it is first, account for WeekArea
					Dim headerRect As New Rectangle(x, rect.Top, If(i <> loopFirstVisible, width, width + weekAreaWidth), height)
					headerElement.Rect = headerRect

					Me.ChildElements.Add(headerElement)

					' Adjust x position for next item.
					x += headerRect.Width
					remainingWidth -= headerRect.Width

				End If

				' visibleDay advances on every pass, including skipped positions, so each position
				' keeps its own weekday.
				visibleDay = CType(monthView, UltraScheduleControlBase).GetNextVisibleDay(visibleDay.DayOfTheWeek)

				' With weekend days being compressed, we don't want to add Sunday to the
				' collection of visible headers (if CompressWeekends is true and Saturday is
				' visible, then we assume Sunday is also visible.
				'
				If monthView.InternalGetWeekendDisplayStyle() = WeekendDisplayStyleEnum.Compressed AndAlso visibleDay.DayOfTheWeek = DayOfWeekEnum.Sunday Then
					visibleDay = CType(monthView, UltraScheduleControlBase).GetNextVisibleDay(visibleDay.DayOfTheWeek)
				End If
				i += 1
			Loop
		End Sub

		''' <summary>
		''' Indicates whether or not how adjacent borders will be displayed.
		''' </summary>
		''' <returns>A boolean value indicating whether or not adjacent borders can be merged (true), or not (false).</returns>
		Friend Function CanMergeAdjacentBorders() As Boolean
			Dim monthView As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)
			Dim style As UIElementBorderStyle = monthView.BorderStyleDayOfWeekHeaderResolved

			If style = UIElementBorderStyle.Dashed OrElse style = UIElementBorderStyle.Dotted OrElse style = UIElementBorderStyle.Solid Then
				Return True
			End If
			Return False
		End Function
	End Class


	''' <summary>
	''' UIElement that represents the area that the DayOfWeekElement will be placed.
	''' </summary>
	Public Class DayOfWeekHeaderUIElement
		Inherits UIElement

		' Member Variables
		'
		Private dayOfWeekValue As DayOfWeek = Nothing
		''' <summary>
		''' Stays -1 unless set by the three-argument constructor. Position 0 drives border and
		''' week-area handling.
		''' </summary>
		Private visiblePositionValue As Integer = -1


		''' <summary>
		''' Initializes a new instance of the DayOfWeekHeaderUIElement. 
		''' </summary>
		''' <param name="parent">The parent element on which the DayOfWeekHeaderUIElement will be displayed.</param>
		Public Sub New(ByVal parent As UIElement)
			MyBase.New(parent)
		End Sub


		''' <summary>
		''' Initializes a new instance of the DayOfWeekHeaderUIElement. 
		''' </summary>
		''' <param name="parent">The parent element on which the DayOfWeekHeaderUIElement will be displayed.</param>
		''' <param name="dayOfWeek">The day of week to display.</param>
		''' <param name="visiblePosition">The visible position.</param>
		Public Sub New(ByVal parent As UIElement, ByRef dayOfWeek As DayOfWeek, ByVal visiblePosition As Integer)
			MyBase.New(parent)

			Me.dayOfWeekValue = dayOfWeek
			Me.visiblePositionValue = visiblePosition

			' A disabled day of week yields a disabled header.
			If Not Me.dayOfWeekValue.Enabled Then
				Me.Enabled = False
			End If
		End Sub


		''' <summary>
		''' Gets a integer value indicating the visible position of the column header.
		''' </summary>
		Public ReadOnly Property VisiblePosition() As Integer
			Get
				Return Me.visiblePositionValue
			End Get
		End Property

		''' <summary>
		''' Gets a reference to the DayOfWeek.
		''' </summary>
		Public ReadOnly Property DayOfWeek() As DayOfWeek
			Get
				Return Me.dayOfWeekValue
			End Get
		End Property

		''' <summary>
		''' Raises the Click event and, by default, fires MouseDown
		''' </summary>
		Protected Overrides Sub OnClick()
			Dim monthView As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)

			Dim e As New DayOfWeekHeaderClickedEventArgs(monthView, Me.DayOfWeek)
			monthView.OnDayOfWeekHeaderClicked(e)

			' Don't call base, which defaults to firing MouseDown
		End Sub


		' Override BorderSides.  If the style is none, then the sides should be none to avoid bad
		' corners
		Public Overrides ReadOnly Property BorderSides() As Border3DSide
			Get
				If Me.BorderStyle = UIElementBorderStyle.None Then
					Return CType(0, Border3DSide)
				Else
					Return Me.GetBorderSides()
				End If
			End Get
		End Property

		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				Dim monthView As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)
				Return monthView.BorderStyleDayOfWeekHeaderResolved
			End Get
		End Property

		Protected Overrides ReadOnly Property ClipChildren() As Boolean
			Get
				Return True
			End Get
		End Property

		Protected Overrides Sub PositionChildElements()
			' Clear out list of current elements.
			If childElementsCollection IsNot Nothing Then
				childElementsCollection.Clear()
			End If

			Dim monthView As UltraMonthViewSingle = DirectCast(Control, UltraMonthViewSingle)
			Dim resolvedAppearance As New AppearanceData()
			Dim appearanceFlags As AppearancePropFlags = CType(0, AppearancePropFlags)
			appearanceFlags = AppearancePropFlags.AllRender

			monthView.ResolveDayOfWeekHeaderAppearance(dayOfWeekValue, resolvedAppearance, appearanceFlags)

			If resolvedAppearance.HasPropertyBeenSet(AppearancePropFlags.Image) Then
				Dim imageElement As ImageUIElement = Nothing

				Dim img As Image = DirectCast(resolvedAppearance.Image, Image)
				If img IsNot Nothing Then
					imageElement = New ImageUIElement(Me, img)

					ChildElements.Add(imageElement)
					monthView.AlignImageUIElement(imageElement, monthView.ConvertHAlignVAlignToContentAlignment(resolvedAppearance.ImageHAlign, resolvedAppearance.ImageVAlign))
				End If
			End If

			Dim textElement As TextUIElement = New TextUIElement(Me, GetDisplayString())
			ChildElements.Add(textElement)

			Dim rect As Rectangle = RectInsideBorders

			' When week numbers are visible, position 0 spans the pre-week area, so its text
			' starts after that width.
			If monthView.WeekNumbersVisible AndAlso visiblePositionValue = 0 Then
				Dim weekAreaWidth As Integer = monthView.GetPreWeekAreaWidth()
				rect.X += weekAreaWidth
				rect.Width -= weekAreaWidth
			End If

			textElement.Rect = rect
		End Sub

		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Dim monthView As UltraMonthViewSingle = DirectCast(Control, UltraMonthViewSingle)
			monthView.ResolveDayOfWeekHeaderAppearance(dayOfWeekValue, appearance, requestedProps)
		End Sub

		Private Function GetDisplayString() As String
			Dim monthView As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)
			Return Me.GetDisplayString(monthView.DayOfWeekHeaderDisplayStyle, True)
		End Function

		Private Function GetDisplayString(ByVal dayOfWeekHeaderDisplayStyle As DayDisplayStyleEnum, ByVal useShortDescriptionsForCompressedDays As Boolean) As String
			Dim monthView As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)

			' Compressed weekends give Saturday a combined Saturday/Sunday label, whatever the
			' display style.
			If monthView.InternalGetWeekendDisplayStyle() = WeekendDisplayStyleEnum.Compressed AndAlso dayOfWeekValue.DayOfTheWeek = DayOfWeekEnum.Saturday Then
				Return Me.GetCompressedDisplayString(useShortDescriptionsForCompressedDays)
			End If

			' Custom picks the longest form that fits: full names if the widest visible full name
			' is narrower than a column, else short names, else the first letter. The widest of
			' all visible days is measured, so every header picks the same form.
			If dayOfWeekHeaderDisplayStyle = DayDisplayStyleEnum.Custom Then
				Dim fontAppearance As New AppearanceData()
				Dim flags As AppearancePropFlags = CType(0, AppearancePropFlags)
				flags = AppearancePropFlags.FontData
				monthView.ResolveDayOfWeekHeaderAppearance(dayOfWeekValue, fontAppearance, flags)
				Dim headerFont As Font = monthView.Font
				Dim localFont As Font = Nothing

				If fontAppearance.HasFontData Then
					localFont = fontAppearance.CreateFont(headerFont)
					If localFont IsNot Nothing Then
						headerFont = localFont
					End If
				End If

				Dim weekAreaWidth As Integer = monthView.GetPreWeekAreaWidth()
				' For example, (700 - 20) \ 7 = 97.
				Dim colWidth As Integer = (Parent.RectInsideBorders.Width - weekAreaWidth) \ monthView.GetNumberOfVisibleHeaders()

				If Me.GetWidthOfWidestDayOfWeek(headerFont, False) < colWidth Then
					If localFont IsNot Nothing Then
						localFont.Dispose()
					End If
					Return Me.dayOfWeekValue.LongDescriptionResolved
				End If
				If Me.GetWidthOfWidestDayOfWeek(headerFont, True) < colWidth Then
					If localFont IsNot Nothing Then
						localFont.Dispose()
					End If
					Return Me.dayOfWeekValue.ShortDescriptionResolved
				End If

				If localFont IsNot Nothing Then
					localFont.Dispose()
				End If
				Return Me.dayOfWeekValue.LongDescriptionResolved.Substring(0, 1)
			End If
			' Short uses the first character of the short description; any other style gives an
			' empty string.
			Return If(dayOfWeekHeaderDisplayStyle = DayDisplayStyleEnum.Full, Me.dayOfWeekValue.LongDescriptionResolved, If(dayOfWeekHeaderDisplayStyle = DayDisplayStyleEnum.Medium, Me.dayOfWeekValue.ShortDescriptionResolved, If(dayOfWeekHeaderDisplayStyle = DayDisplayStyleEnum.[Short], Me.dayOfWeekValue.ShortDescriptionResolved.Substring(0, 1), "")))
		End Function

		Private Function GetCompressedDisplayString() As String
			Return Me.GetCompressedDisplayString(True)
		End Function

		Private Function GetCompressedDisplayString(ByVal useShortDescriptionsForCompressedDays As Boolean) As String
			Dim monthView As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)

			If monthView.InternalGetWeekendDisplayStyle() = WeekendDisplayStyleEnum.Compressed AndAlso dayOfWeekValue.DayOfTheWeek = DayOfWeekEnum.Saturday Then
				Dim result As String
				' Saturday's description, a slash, then Sunday's, both short or both long.
				result = If(useShortDescriptionsForCompressedDays, monthView.CalendarInfo.DaysOfWeek(DayOfWeekEnum.Saturday).ShortDescriptionResolved, monthView.CalendarInfo.DaysOfWeek(DayOfWeekEnum.Saturday).LongDescriptionResolved)
				result += "/"
				result += If(useShortDescriptionsForCompressedDays, monthView.CalendarInfo.DaysOfWeek(DayOfWeekEnum.Sunday).ShortDescriptionResolved, monthView.CalendarInfo.DaysOfWeek(DayOfWeekEnum.Sunday).LongDescriptionResolved)
				Return result
			End If

			' shouldn't happen
			Return ""
		End Function

		''' <summary>
		''' Gets a width value as the measurement of the WidestDayOfWeek based on the member font.
		''' </summary>
		''' <param name="font">A font to apply to the measurements..</param>
		''' <param name="shortDesc">A boolean value to indicate whether or not to use short description during measurement.</param>
		''' <returns>An integer value as the width of the widest day of the week.</returns>
		Private Function GetWidthOfWidestDayOfWeek(ByVal font As System.Drawing.Font, ByVal shortDesc As Boolean) As Integer
			Dim monthView As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)

			' The cached Graphics is released after all seven days are measured.
			Dim cachedGraphics As System.Drawing.Graphics = monthView.GetCachedGraphics()

			Dim width As Integer = 0

			Dim iDay As Integer = 0
			' Covers DayOfWeekEnum values 0 to 6, skipping missing or hidden days; 0 is returned
			' if none is visible.
			Do While iDay < 7
				Dim dow As DayOfWeek = monthView.CalendarInfo.DaysOfWeek(CType(iDay, DayOfWeekEnum))
				If dow IsNot Nothing Then
					If monthView.IsDayOfWeekVisible(dow) Then
						Dim s As String
						s = If(shortDesc, dow.ShortDescriptionResolved, dow.LongDescriptionResolved)
						If monthView.MeasureString(s, dow).Width > width Then
							width = monthView.MeasureString(s, dow).Width
						End If
					End If
				End If

				iDay += 1
			Loop

			monthView.ReleaseCachedGraphics(cachedGraphics)

			Return width
		End Function

		''' <summary>
		''' With mergeable borders every header omits its right side. When the control has a border,
		''' position 0 also omits its left and all headers omit their top.
		''' </summary>
		Private Function GetBorderSides() As Border3DSide
			Dim monthView As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)
			Dim edhau As DayOfWeekHeaderAreaUIElement = CType(Me.Parent, DayOfWeekHeaderAreaUIElement)

			' all for sides
			Dim sides As Border3DSide = Border3DSide.All

			If Not edhau.CanMergeAdjacentBorders() Then
				Return sides
			End If

			' because of conlapsing borders, we only want to draw:
			' left/right/bottom for border all; and left/top/right for others
			If Me.visiblePositionValue = 0 AndAlso Not (monthView.BorderStyle = UIElementBorderStyle.None) Then
				sides = sides And Not (Border3DSide.Left)
			End If

			' always don't draw the right of any ColHeader
			sides = sides And Not (Border3DSide.Right)

			If Not (monthView.BorderStyle = UIElementBorderStyle.None) Then
				sides = sides And Not (Border3DSide.Top)
			End If
			Return sides
		End Function
	End Class
End Namespace
