' Lays out and draws the day number in a day of the single month view. Each layout rebuilds the
' children, reusing old ones where it can. The children are an optional image, then either a plain
' text element or, for today's selected day in the Office2003 and VisualStudio2005 styles, a
' CurrentDayNumberSelectionAreaUIElement sized to the text. Selection is shown only for the active
' owner, which is found through the OwnerUIElement ancestor.
#Region " Imports "

Imports System.Collections.Generic
Imports System.Drawing
Imports Infragistics.Win


#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle

	''' <summary>
	''' UIElement that draws the contents for displaying the day number in a day of the month view.
	''' </summary>
	Public Class DayNumberUIElement
		Inherits UIElement

		''' <summary>
		''' Day number text set by InitText; it feeds the text child or the selection area, and it
		''' is measured to size that area.
		''' </summary>
		Private text As String = ""

		''' <summary>
		''' Initializes an instance of MonthViewSingleDayNumberUIElement. 
		''' </summary>
		''' <param name="parent">The parent element on which the MonthViewSingleDayNumberUIElement will be displayed.</param>
		Public Sub New(ByVal parent As UIElement)
			MyBase.New(parent)
		End Sub

		''' <summary>
		''' Sets the text to be displayed on the MonthViewSingleDayNumberUIElement. 
		''' </summary>
		''' <param name="text">The string to be displayed on the MonthViewSingleDayNumberUIElement.</param>
		Friend Sub InitText(ByVal text As String)
			Me.text = text
		End Sub

		' Don't want to draw the background.
		Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)

		End Sub

		Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
			Dim monthView As UltraMonthViewSingle = TryCast(drawParams.ControlElement.Control, UltraMonthViewSingle)

			' The Standard view style draws nothing here; other styles underline only the element
			' whose day ancestor falls on today, comparing the date part only.
			Dim calendarViewStyle As Infragistics.Win.UltraWinSchedule.ViewStyle = monthView.CalendarLook.ViewStyle
			If calendarViewStyle = Infragistics.Win.UltraWinSchedule.ViewStyle.Standard Then
				Return
			End If
			Dim dayElement As DayUIElement = TryCast(Me.GetAncestor(GetType(DayUIElement)), DayUIElement)
			If dayElement.Date.Date <> System.DateTime.Today Then
				Return
			End If
			Dim borderColor As Color
			' With themes active the line uses the control's today border color; otherwise it
			' takes the back color resolved for today's selected day appearance.
			If monthView.ThemesActive Then
				borderColor = monthView.TodayBorderColor
			Else
				Dim selectedFlags As AppearancePropFlags = AppearancePropFlags.BackColor
				Dim selectedAppearance As New AppearanceData()
				monthView.ResolveSelectedDayAppearance(Date.Today, selectedAppearance, selectedFlags)
				borderColor = selectedAppearance.BackColor
			End If

			Dim rect As Rectangle = Me.RectInsideBorders
			Dim borderPen As Pen = Utilities.CreatePen(borderColor)
			' Rectangle.Bottom and Right are exclusive, so subtracting one puts the line on the
			' last pixel row inside the borders.
			drawParams.Graphics.DrawLine(borderPen, New Point(rect.Left, rect.Bottom - 1), New Point(rect.Right - 1, rect.Bottom - 1))
			borderPen.Dispose()
		End Sub

		Protected Overrides ReadOnly Property DrawsFocusRect() As Boolean
			Get
				' A focus rectangle is drawn only when this element shows selection and the
				' calendar day for its date exists and is the activated day.
				If Not (Me.ShouldDrawSelection) Then
					Return False
				End If

				Dim monthView As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)
				Dim dayElement As DayUIElement = TryCast(Me.GetAncestor(GetType(DayUIElement)), DayUIElement)
				Dim calendarDay As Day = Nothing
				calendarDay = monthView.CalendarInfo.GetDay(dayElement.Date, False)

				If Not calendarDay Is Nothing AndAlso calendarDay.Activated Then
					Return True
				End If
				Return False
			End Get
		End Property

		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				Return UIElementBorderStyle.None
			End Get
		End Property

		Protected Overrides ReadOnly Property ClipChildren() As Boolean
			Get
				Return True
			End Get
		End Property

		Protected Overrides Sub PositionChildElements()
			' Keep the current list of elements to reuse.
			Dim oldElements As Infragistics.Win.UIElementsCollection = Me.ChildElements

			' Create new list.
			Me.childElementsCollection = Nothing

			' Passes the old children so AddChildUIElements can reuse a text or selection area
			' element instead of creating one.
			Me.AddChildUIElements(oldElements)
		End Sub

		Private Sub AddChildUIElements(ByVal oldElements As UIElementsCollection)
			Dim rect As Rectangle = Me.RectInsideBorders
			Dim monthView As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)
			Dim dayElement As DayUIElement = TryCast(Me.GetAncestor(GetType(DayUIElement)), DayUIElement)

			Dim resolvedAppearance As New AppearanceData()
			Dim appearanceFlags As AppearancePropFlags = CType(0, AppearancePropFlags)
			appearanceFlags = AppearancePropFlags.AllRender

			Me.InitAppearance(resolvedAppearance, appearanceFlags)

			monthView.ResolveDayHeaderAppearance(dayElement.Date, resolvedAppearance, appearanceFlags)

			Dim img As System.Drawing.Image = Nothing
			Dim imageElement As ImageUIElement = Nothing
			If resolvedAppearance.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.Image) Then
				img = CType(resolvedAppearance.Image, Image)
				If Not img Is Nothing Then
					imageElement = New ImageUIElement(Me, img)
				End If

				Me.ChildElements.Add(imageElement)

				monthView.AlignImageUIElement(imageElement, monthView.ConvertHAlignVAlignToContentAlignment(resolvedAppearance.ImageHAlign, resolvedAppearance.ImageVAlign))
			End If

			' The text gets the area the image doesn't take. In a 100-pixel rect at x 0 with a
			' 16-pixel image aligned left, the text starts at 16 and is 84 wide. Aligned right, it
			' stays at 0 and is 84 wide. Other alignments keep the full rect.
			Dim textRect As Rectangle = rect
			If Not (imageElement Is Nothing) Then
				Dim x As Integer = rect.Left
				Dim y As Integer = rect.Top
				Dim width As Integer = rect.Width
				Dim height As Integer = rect.Height

				If resolvedAppearance.ImageHAlign = HAlign.Left Then
					x += imageElement.Rect.Width
					width -= imageElement.Rect.Width
				ElseIf resolvedAppearance.ImageHAlign = HAlign.Right Then
					width -= imageElement.Rect.Width
				Else
					' For all other H alignment types, don't return a Rect that bumps up
					' against any image element. The TextUIElement will handle the
					' appropriate alignment.
					'
				End If

				textRect = New Rectangle(x, y, width, height)
			End If

			If Me.ShouldAddCurrentDayNumberSelectionAreaElement Then
				' The selection area is as wide as the measured day number text, not the whole
				' header, and it keeps textRect's left edge for left alignment.
				Dim width As Integer = monthView.MeasureString(text, dayElement).Width

				Dim selectionAreaRect As Rectangle = textRect
				selectionAreaRect.Width = width
				If resolvedAppearance.TextHAlign = HAlign.Center Then
					' Centering uses the full rect, not textRect: rect X 0, width 100 and text
					' width 20 give X 40.
					selectionAreaRect.X = rect.X + rect.Width \ 2 - width \ 2
				ElseIf resolvedAppearance.TextHAlign = HAlign.Right Then
					selectionAreaRect.X = textRect.Right - width
				End If

				' Ending one pixel short leaves the row at Bottom - 1, where DrawForeground draws
				' today's line, outside the selection area.
				selectionAreaRect.Height -= 1 ' Indent from bottom of DayHeaderAreaUIElement or DayUIElement.

				' Reuses a selection area element from the previous layout when there is one,
				' updating its text.
				Dim selectionAreaElement As CurrentDayNumberSelectionAreaUIElement = TryCast(Infragistics.Win.UIElement.ExtractExistingElement(oldElements, GetType(CurrentDayNumberSelectionAreaUIElement), True), CurrentDayNumberSelectionAreaUIElement)
				If selectionAreaElement Is Nothing Then
					selectionAreaElement = New CurrentDayNumberSelectionAreaUIElement(Me, Me.text)
				Else
					selectionAreaElement.Initialize(Me.text)
				End If
				selectionAreaElement.Rect = selectionAreaRect

				Me.ChildElements.Add(selectionAreaElement)
			Else
				Dim textElement As TextUIElement = TryCast(Infragistics.Win.UIElement.ExtractExistingElement(oldElements, GetType(TextUIElement), True), TextUIElement)
				If textElement Is Nothing Then
					textElement = New TextUIElement(Me, Me.text)
				Else
					textElement.Text = Me.text
				End If

				textElement.Rect = textRect

				Me.ChildElements.Add(textElement)
			End If
		End Sub

		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Dim dayElement As DayUIElement = TryCast(Me.GetAncestor(GetType(DayUIElement)), DayUIElement)
			Dim monthView As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)

			' The selected header appearance applies only when selection isn't hidden, the day is
			' selected and this element's owner is the active one; otherwise the plain day header
			' appearance is used.
			If Not monthView.HideSelection AndAlso monthView.IsDaySelected(dayElement.Date) AndAlso Me.ShouldDrawSelection Then
				If Me.ShouldAddCurrentDayNumberSelectionAreaElement Then
					' When the selection area child carries the selected look, the background and
					' fore color come from the plain day header appearance. Those flags are then
					' removed from requestedProps, so the selected appearance supplies only the
					' remaining properties.
					Dim flags As AppearancePropFlags = AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor Or AppearancePropFlags.BackColorAlpha Or AppearancePropFlags.BackColor2 Or AppearancePropFlags.BackGradientStyle Or AppearancePropFlags.BackHatchStyle Or AppearancePropFlags.BackGradientAlignment

					Dim tempFlags As AppearancePropFlags = flags
					' Only the requested flags among these are resolved here.
					tempFlags = tempFlags And requestedProps
					monthView.ResolveDayHeaderAppearance(dayElement.Date, appearance, tempFlags)
					requestedProps = requestedProps And Not flags
				End If

				monthView.ResolveSelectedDayHeaderAppearance(dayElement.Date, appearance, requestedProps)
			Else
				monthView.ResolveDayHeaderAppearance(dayElement.Date, appearance, requestedProps)
			End If
		End Sub

		Private ReadOnly Property ShouldAddCurrentDayNumberSelectionAreaElement() As Boolean
			Get
				Dim monthView As UltraMonthViewSingle = CType(Control, UltraMonthViewSingle)
				Dim dayElement As DayUIElement = TryCast(GetAncestor(GetType(DayUIElement)), DayUIElement)

				' True only for the Office2003 and VisualStudio2005 styles, when this day is
				' today, is selected and this element draws selection.
				If monthView.CalendarLook.ViewStyle = ViewStyle.Office2003 OrElse _
				   monthView.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005 Then
					If dayElement.Date.Date = Date.Today AndAlso _
					   monthView.IsDaySelected(dayElement.Date) Then
						Return Me.ShouldDrawSelection
					End If
				End If

				Return False
			End Get
		End Property

		Friend ReadOnly Property ShouldDrawSelection() As Boolean
			Get
				Dim monthViewSingleBase As UltraMonthViewSingleBase = TryCast(Me.Control, UltraMonthViewSingleBase)
				' Elements outside any owner always draw selection; inside one, only the control's
				' active owner does.
				If Me.Owner Is Nothing OrElse Me.Owner Is monthViewSingleBase.ActiveOwner Then
					Return True
				End If
				Return False
			End Get
		End Property

		Friend ReadOnly Property Owner() As Owner
			Get
				' Owner of the nearest OwnerUIElement ancestor, or Nothing when there is none.
				Dim oue As OwnerUIElement = TryCast(Me.GetAncestor(GetType(OwnerUIElement)), OwnerUIElement)
				If oue Is Nothing Then
					Return Nothing
				End If
				Return oue.Owner
			End Get
		End Property
	End Class

End Namespace
