' Builds each week row of the multi-month view. A week element lays out an optional week-number
' cell on the left and a day-area element in the rest of the row, and on each layout pass it
' resets the existing child elements instead of creating new ones. Both elements take their
' appearance from the owning multi-month control. For selection, both return the week, or its
' alternate item, when week selection is allowed, and otherwise the parent's item. The week
' element also provides an accessibility object that lists its visible days, sorted by date, as
' children and moves to neighbouring weeks within a month and across the grid of visible months.
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti

	''' <summary>
	''' Text element that shows the calendar week number of its containing week. It draws a border
	''' and text only while the control's WeekNumbersVisible is true. When that is false, the cell
	''' keeps its rectangle and its back color still paints.
	''' </summary>
	Public Class WeekNumberUIElement
		Inherits TextUIElement

		#Region "Member Variables"

		''' <summary>
		''' One shared instance for every week-number element, filled once by the shared
		''' constructor.
		''' </summary>
		Friend Shared defaultAppData As AppearanceData
		Private monthViewMulti As UltraMonthViewMultiBase = Nothing
		Private weekNumber As Integer = 0

		#End Region 'Member Variables

		#Region "Constructor"

		Shared Sub New()
			WeekNumberUIElement.defaultAppData = New AppearanceData()
			WeekNumberUIElement.defaultAppData.BackColor = Color.Transparent
			WeekNumberUIElement.defaultAppData.ForeColor = SystemColors.WindowText
			WeekNumberUIElement.defaultAppData.BorderColor = SystemColors.WindowText
			WeekNumberUIElement.defaultAppData.TextHAlign = HAlign.Center
			WeekNumberUIElement.defaultAppData.TextVAlign = VAlign.Middle
		End Sub

		''' <summary>
		''' The owning control is cast from the control element. The element must therefore be
		''' created under an UltraMonthViewMultiBase, or the CType throws.
		''' </summary>
		Public Sub New(ByVal parent As UIElement, ByVal weekNumber As Integer)
			MyBase.New(parent, weekNumber.ToString())
			Me.weekNumber = weekNumber
			Me.monthViewMulti = CType(Me.ControlElement.UltraControl, UltraMonthViewMultiBase)
		End Sub

		''' <summary>
		''' Used when WeekUIElement.PositionChildElements reuses this element. It updates the stored
		''' number and the displayed text together, so the reused cell shows the new week.
		''' </summary>
		Friend Sub Reset(ByVal weekNumber As Integer)
			Me.weekNumber = weekNumber
			Me.Text = Me.weekNumber.ToString()
		End Sub

		#End Region 'Constructor

		#Region "Properties"

		''' <summary>
		''' Not stored. It is read from the nearest WeekUIElement ancestor on each call, so the
		''' element must sit under a week row.
		''' </summary>
		Public ReadOnly Property Week() As Week
			Get
				Return CType(Me.GetAncestor(GetType(WeekUIElement)), WeekUIElement).Week
			End Get
		End Property

		Private ReadOnly Property VisibleMonth() As VisibleMonth
			Get
				Return TryCast(MyBase.GetContext(GetType(VisibleMonth), True), VisibleMonth)
			End Get
		End Property

		#End Region 'Properties

		#Region "Overrides"

			#Region "Base Class Overrides"

		''' <summary>
		''' A solid border appears only while week numbers are visible. BorderSides limits it to the
		''' right edge, where the number column meets the day area.
		''' </summary>
		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				Return If(Me.monthViewMulti.WeekNumbersVisible, UIElementBorderStyle.Solid, UIElementBorderStyle.None)
			End Get
		End Property

		Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
			Get
				Return System.Windows.Forms.Border3DSide.Right
			End Get
		End Property

		''' <summary>
		''' The appearance comes from the control's week-header resolution for this element's week,
		''' with False as the final argument.
		''' </summary>
		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Me.monthViewMulti.ResolveWeekHeaderAppearance(Me.Week, appearance, requestedProps, False)
		End Sub

		''' <summary>
		''' Nothing is drawn in the foreground while week numbers are hidden. With font overrides
		''' on, the size is the appearance font size if one is set, otherwise the control's font
		''' size, multiplied by MetricInfo.WeekNumberPercent. For example, a 10-point font and a
		''' factor of 0.8 would draw at 8 points.
		''' </summary>
		Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
			If Me.monthViewMulti.WeekNumbersVisible Then
				If Me.monthViewMulti.OverrideFontSettings Then
					Me.monthViewMulti.InitializeFontOverride(drawParams.AppearanceData)
					Dim fontSize As Single
					If drawParams.AppearanceData.HasPropertyBeenSet(AppearancePropFlags.FontSize) Then
						fontSize = drawParams.AppearanceData.FontData.SizeInPoints
					Else
						fontSize = Me.Control.Font.SizeInPoints
					End If
					fontSize = fontSize * UltraMonthViewMultiBase.MetricInfo.WeekNumberPercent
					drawParams.AppearanceData.FontData.SizeInPoints = fontSize
				End If

				MyBase.DrawForeground(drawParams)
			End If
		End Sub

		''' <summary>
		''' Follows the same rules as WeekUIElement.SelectableItem. Clicking the number targets the
		''' whole week only when AllowWeekSelection is on. Otherwise the parent's item is returned,
		''' or Nothing when there is no parent.
		''' </summary>
		Public Overrides ReadOnly Property SelectableItem() As ISelectableItem
			Get
				If Me.monthViewMulti.AllowWeekSelection Then
					If Me.monthViewMulti.UseAlternateSelectedDateRanges Then
						Return Me.Week.AlternateSelectableItem
					End If
					Return Me.Week
				End If
				If Not (Me.Parent Is Nothing) Then
					Return Me.Parent.SelectableItem
				End If
				Return Nothing
			End Get
		End Property

		''' <summary>
		''' Fills only the area inside the borders, so the back color stays clear of the right-edge
		''' border line.
		''' </summary>
		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
			drawParams.DrawBackColor(Me.RectInsideBorders)
		End Sub

			#End Region 'Base Class Overrides

		#End Region 'Overrides

	End Class

	''' <summary>
	''' One week row inside a month. Its PrimaryContext is its Week, and GetWeekAccessibleObject and
	''' Navigate use that context to look the row up by week.
	''' </summary>
	Public Class WeekUIElement
		Inherits UIElement

		#Region "Member Variables"

		Friend Shared defaultAppData As AppearanceData
		Private currentWeek As Week = Nothing
		''' <summary>
		''' Handed unchanged to the day-area child. It is separate from Week.WeekNumber, which is
		''' the number the number cell shows.
		''' </summary>
		Private currentVisibleWeekNumber As Integer = 0
		Private monthViewMulti As UltraMonthViewMultiBase = Nothing
		''' <summary>
		''' Created on first use by AccessibilityInstance and then returned on every later call.
		''' </summary>
		Private accessibleObject As AccessibleObject = Nothing

		#End Region 'Member Variables

		#Region "Constructor"

		Shared Sub New()
			WeekUIElement.defaultAppData = New AppearanceData()
			WeekUIElement.defaultAppData.BackColor = Color.Transparent
			WeekUIElement.defaultAppData.ForeColor = SystemColors.WindowText
			WeekUIElement.defaultAppData.BorderColor = SystemColors.WindowText
		End Sub


		''' <summary>
		''' PrimaryContext is set to the week so that lookups by week context, such as the one in
		''' GetWeekAccessibleObject, can find this row.
		''' </summary>
		Public Sub New(ByVal parent As UIElement, ByVal week As Week, ByVal visibleWeekNumber As Integer)
			MyBase.New(parent)
			Me.currentWeek = week
			Me.currentVisibleWeekNumber = visibleWeekNumber
			Me.monthViewMulti = CType(Me.ControlElement.UltraControl, UltraMonthViewMultiBase)
			Me.PrimaryContext = week
		End Sub

		Public ReadOnly Property VisibleWeekNumber() As Integer
			Get
				Return Me.currentVisibleWeekNumber
			End Get
		End Property

		''' <summary>
		''' Changes the week, the visible number and the context together, but does not touch the
		''' children. The number cell and the day area pick up the new values only on the next
		''' PositionChildElements pass.
		''' </summary>
		Friend Sub Reset(ByVal week As Week, ByVal visibleWeekNumber As Integer)
			Me.currentWeek = week
			Me.currentVisibleWeekNumber = visibleWeekNumber
			Me.PrimaryContext = week
		End Sub

		#End Region 'Constructor

		#Region "Properties"

		Public ReadOnly Property Week() As Week
			Get
				Return Me.currentWeek
			End Get
		End Property

		#End Region 'Properties

		#Region "Methods"

		''' <summary>
		''' Lays out children from left to right inside the borders. For example, an inner rectangle
		''' 200 pixels wide with a week-number width of 20 gives the number cell 20 pixels at full
		''' height, and the day area starts 20 pixels to the right with the remaining 180.
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			' The old collection is held here before the field is cleared. ExtractExistingElement
			' can then search it while ChildElements collects the new list, and any old child that
			' is not extracted is dropped.
			Dim oldElements As UIElementsCollection = MyBase.ChildElements
			MyBase.childElementsCollection = Nothing
			Dim remainingArea As System.Drawing.Rectangle = Me.RectInsideBorders
			Dim metrics As UltraMonthViewMultiBase.MetricInfo = Me.monthViewMulti.MonthSizeInfo
			Dim weekNumberRect As Size
			Dim weekNumberElement As WeekNumberUIElement
			' The number column exists only when the metrics show a week-number area. Its width
			' comes from WeekNumberSize, and its height is the full row height.
			If metrics.ShowWeekNumberArea Then
				weekNumberRect = metrics.WeekNumberSize
				Dim weekAreaRect As Size = metrics.WeekAreaSize
				weekNumberElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(WeekNumberUIElement), True), WeekNumberUIElement)
				If weekNumberElement Is Nothing Then
					weekNumberElement = New WeekNumberUIElement(Me, Me.currentWeek.WeekNumber)
				Else
					weekNumberElement.Reset(Me.currentWeek.WeekNumber)
				End If
				weekNumberElement.Rect = New Rectangle(remainingArea.X, remainingArea.Y, weekNumberRect.Width, remainingArea.Height)
				remainingArea.X = remainingArea.X + weekNumberRect.Width
				remainingArea.Width = remainingArea.Width - weekNumberRect.Width
				MyBase.ChildElements.Add(weekNumberElement)
			End If


			' The day area is always present, whether or not a number column was added, and it
			' receives whatever width is left.
			Dim dayAreaElement As DayAreaUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(DayAreaUIElement), True), DayAreaUIElement)

			If dayAreaElement Is Nothing Then
				dayAreaElement = New DayAreaUIElement(Me, Me.currentVisibleWeekNumber)
			Else
				dayAreaElement.Reset(Me.currentVisibleWeekNumber)
			End If

			MyBase.ChildElements.Add(dayAreaElement)
			dayAreaElement.Rect = remainingArea

		End Sub

		#End Region 'Methods

		#Region "Overrides"

			#Region "Base Class Overrides"

		''' <summary>
		''' When week selection is allowed, the row returns its week, or the week's alternate item
		''' if the control uses alternate selected date ranges. Otherwise selection defers to the
		''' parent's item.
		''' </summary>
		Public Overrides ReadOnly Property SelectableItem() As ISelectableItem
			Get
				If Me.monthViewMulti.AllowWeekSelection Then
					If Me.monthViewMulti.UseAlternateSelectedDateRanges Then
						Return Me.Week.AlternateSelectableItem
					End If
					Return Me.Week
				End If
				If Not (Me.Parent Is Nothing) Then
					Return Me.Parent.SelectableItem
				End If
				Return Nothing
			End Get
		End Property

		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedPropFlags As AppearancePropFlags)
			Me.monthViewMulti.ResolveWeekAppearance(Me.Week, appearance, requestedPropFlags)
		End Sub


		''' <summary>
		''' Always true, so the row is exposed as its own accessible element.
		''' </summary>
		Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' Created once. The control's factory is used when a control is present; otherwise a
		''' WeekAccessibleObject wrapper is built directly.
		''' </summary>
		Public Overrides ReadOnly Property AccessibilityInstance() As AccessibleObject
			Get
				If Me.accessibleObject Is Nothing Then
					If Not (Me.monthViewMulti Is Nothing) Then
						Me.accessibleObject = Me.monthViewMulti.CreateAccessibilityInstance(Me)
					Else
						Me.accessibleObject = (New WeekUIElement.WeekAccessibleObject(Me)).AccessibleObject
					End If
				End If
				Return Me.accessibleObject
			End Get
		End Property

			#End Region 'Base Class Overrides

		#End Region 'Overrides

		#Region "Accessibility Helpers"

		''' <summary>
		''' Collects the DayUIElement children of the first day-area descendant and sorts them by
		''' date, so accessible child indexes follow calendar order. Non-day children are skipped.
		''' Returns Nothing, not an empty array, when no day area exists yet.
		''' </summary>
		Friend ReadOnly Property VisibleDayElements() As DayUIElement()
			Get
				Dim dayElementList As New ArrayList()
				Dim dayAreaElement As DayAreaUIElement = TryCast(Me.GetDescendant(GetType(DayAreaUIElement)), DayAreaUIElement)
				If dayAreaElement Is Nothing Then
					Return Nothing
				End If

				Dim dayElement As DayUIElement
				For Each childElement As UIElement In dayAreaElement.ChildElements
					dayElement = TryCast(childElement, DayUIElement)
					If Not (dayElement Is Nothing) Then
						dayElementList.Add(dayElement)
					End If
				Next

				dayElementList.Sort(New WeekUIElement.DayUIElementDateComparer())
				Return CType(dayElementList.ToArray(GetType(DayUIElement)), DayUIElement())
			End Get
		End Property

		''' <summary>
		''' Uses only its arguments, so any row can resolve the accessible object of another month's
		''' week. Returns Nothing when the month has no element, when weekIndex is outside 0 to
		''' Weeks.Length - 1, or when no WeekUIElement has that week as its context.
		''' </summary>
		Friend Function GetWeekAccessibleObject(ByVal visibleMonth As VisibleMonth, ByVal weekIndex As Integer) As AccessibleObject
			Dim result As AccessibleObject = Nothing
			Dim monthElement As MonthUIElement = visibleMonth.UIElement
			If monthElement Is Nothing Then
				Return Nothing
			End If

			If weekIndex < 0 OrElse weekIndex >= monthElement.VisibleMonth.Weeks.Length Then
				Return Nothing
			End If

			Dim targetWeek As Week = monthElement.VisibleMonth.Weeks(weekIndex)
			Dim weekElement As WeekUIElement = TryCast(monthElement.GetDescendant(GetType(WeekUIElement), targetWeek), WeekUIElement)
			If Not (weekElement Is Nothing) Then
				result = weekElement.AccessibilityInstance
			End If

			Return result
		End Function

		#End Region 'Accessibility Helpers

		#Region "Class WeekAccessibleObject"

		''' <summary>
		''' Exposes a week row to accessibility clients with the Row role, and its children are the
		''' row's visible days. Its members read from the owning element on each call, so they
		''' reflect the current layout.
		''' </summary>
		Public Class WeekAccessibleObject
			Inherits AccessibleObjectWrapper

			Public Sub New(ByVal weekUIElement As WeekUIElement)
				If weekUIElement Is Nothing Then
					Throw New ArgumentNullException("monthHeaderAreaElement")
				End If

				Me.ownerElement = weekUIElement
			End Sub

			''' <summary>
			''' Screen rectangle of the element's clipped area. It is empty when the element or
			''' control is missing or the control's handle is not created, and State then reports
			''' Offscreen.
			''' </summary>
			Public Overrides ReadOnly Property Bounds() As Rectangle
				Get
					Dim element As UIElement = Me.WeekUIElement
					If element Is Nothing Then
						Return Rectangle.Empty
					End If

					Dim control As Control = element.Control
					If control Is Nothing OrElse Not control.IsHandleCreated Then
						Return Rectangle.Empty
					End If

					Return control.RectangleToScreen(element.ClipRect)
				End Get
			End Property

			Public Overrides ReadOnly Property DefaultAction() As String
				Get
					Return String.Empty
				End Get
			End Property

			Public Overrides ReadOnly Property Description() As String
				Get
					Return Nothing
				End Get
			End Property

			''' <summary>
			''' The default action takes selection, which goes through the same Select path as an
			''' explicit TakeSelection.
			''' </summary>
			Public Overrides Sub DoDefaultAction()
				Dim selectionFlag As AccessibleSelection = AccessibleSelection.TakeSelection
				Me.Select(selectionFlag)
			End Sub

			''' <summary>
			''' Index 0 is the earliest visible day. A negative index, or one not below the number
			''' of visible days, yields Nothing.
			''' </summary>
			Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject
				Dim accessibleChild As AccessibleObject = Nothing
				If index < 0 OrElse index > Me.GetChildCount Then
					Return Nothing
				End If
				Dim dayElements() As DayUIElement = Me.WeekUIElement.VisibleDayElements
				If Not (dayElements Is Nothing) Then
					If index < dayElements.Length Then
						accessibleChild = dayElements(index).AccessibilityInstance
					End If
				End If

				Return accessibleChild
			End Function

			Public Overrides Function GetChildCount() As Integer
				Dim dayElements() As DayUIElement = Me.WeekUIElement.VisibleDayElements
				If dayElements Is Nothing Then
					Return 0
				End If
				Return dayElements.Length
			End Function

			''' <summary>
			''' Reports the calendar's active day as focused only if that day is drawn inside this
			''' row and is fully visible. Otherwise it returns Nothing, including when the control
			''' has no calendar info.
			''' </summary>
			Public Overrides Function GetFocused() As AccessibleObject
				Dim accessibleObject As AccessibleObject = Nothing
				Dim calendarinfo As UltraCalendarInfo = Me.WeekUIElement.monthViewMulti.CalendarInfo
				If calendarinfo Is Nothing Then
					Return Nothing
				End If
				If Not (calendarinfo.ActiveDay Is Nothing) Then
					Dim dayElement As DayUIElement = TryCast(Me.WeekUIElement.GetDescendant(GetType(DayUIElement), calendarinfo.ActiveDay), DayUIElement)
					If Not (dayElement Is Nothing) Then
						If dayElement.IsFullyVisible Then
							accessibleObject = dayElement.AccessibilityInstance
						End If
					End If
				End If

				Return accessibleObject

			End Function

			Protected Overrides Function GetMarshallingControl() As Control
				Return Me.WeekUIElement.Control
			End Function

			''' <summary>
			''' If the row itself is in the Selected state, the row's own accessible object is
			''' returned; otherwise the focused day is returned, which may be Nothing.
			''' </summary>
			Public Overrides Function GetSelected() As AccessibleObject
				Dim accessibleObject As AccessibleObject = Nothing
				If (Me.State And AccessibleStates.Selected) = AccessibleStates.Selected Then
					accessibleObject = Me.AccessibleObject
				Else
					accessibleObject = Me.GetFocused()
				End If

				Return accessibleObject
			End Function

			Public Overrides ReadOnly Property Help() As String
				Get
					Return Nothing
				End Get
			End Property

			Public Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer) As AccessibleObject
				Return MyBase.HitTest(x, y)
			End Function

			''' <summary>
			''' A name set explicitly takes priority. Otherwise the name is built on each call from
			''' a localized label and the long-date range of the week's first and last dates. The
			''' week number, formatted with at least one digit, is added only while week numbers are
			''' visible; when they are hidden, the week-of label is used and no number appears.
			''' </summary>
			Public Overrides Property Name() As String
				Get
					Dim theName As String = MyBase.Name
					If theName Is Nothing Then
						Dim isWeekNumberVisiblr As Boolean = False
						Dim monthViewMulti As UltraMonthViewMultiBase = Me.WeekUIElement.monthViewMulti
						If Not (monthViewMulti Is Nothing) Then
							isWeekNumberVisiblr = monthViewMulti.WeekNumbersVisible
						End If
						Dim weekObject As Week = Me.WeekUIElement.Week

						If isWeekNumberVisiblr Then
							theName = SR.GetString("Accessible_Name_Week") + " " + weekObject.WeekNumber.ToString("d1") + " " + weekObject.FirstDate.ToLongDateString() + " - " + weekObject.LastDate.ToLongDateString()
						Else
							theName = SR.GetString("Accessible_Name_WeekOf") + " " + weekObject.FirstDate.ToLongDateString() + " - " + weekObject.LastDate.ToLongDateString()
						End If

					End If

					Return theName
				End Get
				Set(ByVal Value As String)
					MyBase.Name = Value
				End Set
			End Property

			''' <summary>
			''' Moves through the grid of visible months. MonthDimensionsResolved.Width is the
			''' number of columns and Height is the number of rows. The week's position in its month
			''' is kept or stepped depending on direction, and any direction that resolves to
			''' nothing, including directions not handled here, falls back to the base Navigate.
			''' </summary>
			Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject
				Dim anAccessibleObject As AccessibleObject = Nothing
				Dim monthViewMulti As UltraMonthViewMultiBase = Me.WeekUIElement.monthViewMulti
				If monthViewMulti Is Nothing Then
					Return Nothing
				End If

				Dim monthUIElement As MonthUIElement = TryCast(Me.WeekUIElement.GetAncestor(GetType(MonthUIElement)), MonthUIElement)
				If monthUIElement Is Nothing Then
					Return Nothing
				End If
				Dim visibleMonths As VisibleMonths = monthViewMulti.VisibleMonths
				Dim visibleMonth As VisibleMonth = monthUIElement.VisibleMonth
				Dim monthSizeInfo As Size = monthViewMulti.MonthDimensionsResolved
				Dim numberOfColumns As Integer = monthSizeInfo.Width
				Dim numberOfRows As Integer = monthSizeInfo.Height
				Dim thisMonthRow As Integer = visibleMonth.Row
				Dim thisMonthColumn As Integer = visibleMonth.Col
				Dim visibleIndex As Integer = visibleMonth.Index
				Dim visibleWeeks() As Week = visibleMonth.Weeks
				Dim visibleWeeksList As New ArrayList(visibleWeeks)
				Dim visibleWeekCount As Integer = visibleWeeksList.Count
				Dim visibleWeekIndexOffset As Integer = visibleWeeksList.IndexOf(Me.WeekUIElement.Week)
				Select Case navdir

					' Keeps the same week position in the month to the right. For example, in a
					' grid with 3 columns, a month in column 2 has no right neighbour, and a
					' target month with fewer weeks also leaves the result empty.
					Case AccessibleNavigation.Right
						If thisMonthColumn < numberOfColumns - 1 Then
							Dim rightVisibleMonth As VisibleMonth = visibleMonths(thisMonthRow, thisMonthColumn + 1)
							If visibleWeekIndexOffset < rightVisibleMonth.Weeks.Length Then
								anAccessibleObject = Me.WeekUIElement.GetWeekAccessibleObject(rightVisibleMonth, visibleWeekIndexOffset)
							End If
						End If

					Case AccessibleNavigation.Left
						If thisMonthColumn > 0 Then
							Dim leftVisibleMonth As VisibleMonth = visibleMonths(thisMonthRow, thisMonthColumn - 1)
							If visibleWeekIndexOffset < leftVisibleMonth.Weeks.Length Then
								anAccessibleObject = Me.WeekUIElement.GetWeekAccessibleObject(leftVisibleMonth, visibleWeekIndexOffset)
							End If
						End If

					' Goes to the next week. After the last week of the month it continues to week
					' 0 of the next month in visible-index order, which may lie in the next grid
					' row.
					Case AccessibleNavigation.Next
						If visibleWeekIndexOffset < visibleMonth.Weeks.Length - 1 Then
							anAccessibleObject = Me.WeekUIElement.GetWeekAccessibleObject(visibleMonth, visibleWeekIndexOffset + 1)
						ElseIf visibleIndex + 1 < visibleMonths.Count Then
							Dim nextVisibleMonth As VisibleMonth = visibleMonths(visibleIndex + 1)
							anAccessibleObject = Me.WeekUIElement.GetWeekAccessibleObject(nextVisibleMonth, 0)
						End If

					' Goes to the previous week. Before week 0 it continues to the last week of
					' the month before it in visible-index order.
					Case AccessibleNavigation.Previous
						If visibleWeekIndexOffset > 0 Then
							anAccessibleObject = Me.WeekUIElement.GetWeekAccessibleObject(visibleMonth, visibleWeekIndexOffset - 1)
						ElseIf visibleIndex - 1 >= 0 Then
							Dim previousVisibleMonth As VisibleMonth = visibleMonths(visibleIndex - 1)
							anAccessibleObject = Me.WeekUIElement.GetWeekAccessibleObject(previousVisibleMonth, previousVisibleMonth.Weeks.Length - 1)
						End If


					' Within the month this matches Previous. At the first week, however, it moves
					' to the last week of the month directly above in the same column instead of
					' following index order.
					Case AccessibleNavigation.Up
						If visibleWeekIndexOffset > 0 Then
							anAccessibleObject = Me.WeekUIElement.GetWeekAccessibleObject(visibleMonth, visibleWeekIndexOffset - 1)
						ElseIf thisMonthRow > 0 Then
							Dim aboveVisibleMonth As VisibleMonth = visibleMonths(thisMonthRow - 1, thisMonthColumn)
							anAccessibleObject = Me.WeekUIElement.GetWeekAccessibleObject(aboveVisibleMonth, aboveVisibleMonth.Weeks.Length - 1)
						End If

					' Within the month this matches Next. At the last week it moves to week 0 of
					' the month directly below in the same column.
					Case AccessibleNavigation.Down
						If visibleWeekIndexOffset < visibleMonth.Weeks.Length - 1 Then
							anAccessibleObject = Me.WeekUIElement.GetWeekAccessibleObject(visibleMonth, visibleWeekIndexOffset + 1)
						ElseIf thisMonthRow < numberOfRows - 1 Then
							Dim belowVisibleMonth As VisibleMonth = visibleMonths(thisMonthRow + 1, thisMonthColumn)
							anAccessibleObject = Me.WeekUIElement.GetWeekAccessibleObject(belowVisibleMonth, 0)
						End If

				End Select
				If anAccessibleObject Is Nothing Then
					anAccessibleObject = MyBase.Navigate(navdir)

				End If
				Return anAccessibleObject
			End Function

			''' <summary>
			''' The accessible object of the enclosing month element, or Nothing when the row is not
			''' under a MonthUIElement.
			''' </summary>
			Public Overrides ReadOnly Property Parent() As AccessibleObject
				Get
					Dim monthAccessibleObject As AccessibleObject = Nothing
					Dim monthUIElement As MonthUIElement = TryCast(Me.WeekUIElement.GetAncestor(GetType(MonthUIElement)), MonthUIElement)
					If Not (monthUIElement Is Nothing) Then
						monthAccessibleObject = monthUIElement.AccessibilityInstance
					End If
					Return monthAccessibleObject
				End Get
			End Property

			Public Overrides ReadOnly Property Role() As AccessibleRole
				Get
					Return AccessibleRole.Row
				End Get
			End Property

			''' <summary>
			''' Does nothing on a disabled row. The flags are handled in a fixed order:
			''' RemoveSelection, then TakeSelection, then AddSelection and ExtendSelection together
			''' in one call. A combination of flags can therefore make several SelectItem calls on
			''' the same item.
			''' </summary>
			Public Overrides Sub [Select](ByVal flags As AccessibleSelection)
				If Not Me.WeekUIElement.Enabled Then
					Return
				End If

				Dim monthViewMulti As UltraMonthViewMultiBase = Me.WeekUIElement.monthViewMulti
				Dim selectableItem As ISelectableItem = Me.WeekUIElement.SelectableItem
				Dim removeSelectionFlag As Boolean = AccessibleSelection.RemoveSelection = (AccessibleSelection.RemoveSelection And flags)
				If removeSelectionFlag Then
					monthViewMulti.SelectItem(selectableItem, False, True)
				End If
				Dim takeSelectionFlag As Boolean = AccessibleSelection.TakeSelection = (AccessibleSelection.TakeSelection And flags)
				If takeSelectionFlag Then
					monthViewMulti.SelectItem(selectableItem, False, False)
				End If
				Dim addAccessibleSelection As Boolean = AccessibleSelection.AddSelection = (AccessibleSelection.AddSelection And flags)
				Dim extendAccessibleSelection As Boolean = AccessibleSelection.ExtendSelection = (AccessibleSelection.ExtendSelection And flags)
				If addAccessibleSelection OrElse extendAccessibleSelection Then
					monthViewMulti.SelectItem(selectableItem, extendAccessibleSelection, addAccessibleSelection)
				End If
			End Sub

			''' <summary>
			''' Unavailable when the row is disabled. Otherwise Selectable and Selected come from
			''' the item that SelectableItem returns, which may be the week, its alternate item or a
			''' parent's item. Offscreen is added whenever Bounds is empty, including when the
			''' handle is not created.
			''' </summary>
			Public Overrides ReadOnly Property State() As AccessibleStates
				Get
					Dim accessibleState As AccessibleStates = AccessibleStates.None
					If Not Me.WeekUIElement.Enabled Then
						accessibleState = accessibleState Or AccessibleStates.Unavailable
					Else
						Dim selectableItem As ISelectableItem = Me.WeekUIElement.SelectableItem
						If Not (selectableItem Is Nothing) Then
							Dim selectable As Boolean = selectableItem.IsSelectable
							Dim selected As Boolean = selectableItem.IsSelected
							If selectable Then
								accessibleState = accessibleState Or AccessibleStates.Selectable
							End If
							If selected Then
								accessibleState = accessibleState Or AccessibleStates.Selected
							End If
						End If
					End If

					If Me.Bounds.IsEmpty Then
						accessibleState = accessibleState Or AccessibleStates.Offscreen
					End If
					Return accessibleState
				End Get
			End Property


			''' <summary>
			''' A week row has no value: reading returns an empty string, and writing is ignored.
			''' </summary>
			Public Overrides Property Value() As String
				Get
					Return String.Empty
				End Get
				Set(ByVal Value As String)
				End Set
			End Property

			Friend ReadOnly Property WeekUIElement() As WeekUIElement
				Get
					Return Me.ownerElement
				End Get
			End Property


			#Region "Member Variables"

			Private ownerElement As WeekUIElement = Nothing

			#End Region 'Member Variables

		End Class

		#End Region 'Class WeekAccessibleObject

		#Region "Class DayUIElementDateComparer"

		''' <summary>
		''' Orders DayUIElements by date for VisibleDayElements. Nothing, or any object that is not
		''' a day, sorts before every day, and two identical references, including two Nothings,
		''' compare as equal.
		''' </summary>
		Private Class DayUIElementDateComparer
			Implements IComparer
			#Region "IComparer Members"


			Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
				Dim firstDay As DayUIElement = TryCast(x, DayUIElement)
				Dim secondDay As DayUIElement = TryCast(y, DayUIElement)
				If firstDay Is secondDay Then
					Return 0
				End If

				If firstDay Is Nothing Then
					Return -1
				End If

				If secondDay Is Nothing Then
					Return 1
				End If

				Return DateTime.Compare(firstDay.Date, secondDay.Date)
			End Function

			#End Region
			Public Sub New()


			End Sub
		End Class

		#End Region 'Class DayUIElementDateComparer

	End Class


End Namespace
