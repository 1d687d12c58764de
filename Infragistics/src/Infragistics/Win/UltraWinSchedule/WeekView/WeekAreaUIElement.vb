Namespace Infragistics.Win.UltraWinSchedule.WeekView

	''' <summary>
	''' Lays the visible days out in a grid of at most 3 rows by 2 columns. On 5 or 7 days, one cell
	''' holds two days stacked. The row, column and compressed-day fields are -1 until a layout has
	''' run.
	''' </summary>
	Public Class WeekAreaUIElement
		Inherits UIElement

		Private weekValue As Week = Nothing
		Private numRows As Integer = -1
		Private numCols As Integer = -1
		Private compressedDayOfWeek As Short = -1


		Public Sub New(ByVal parent As UIElement, ByVal week As Week)
			MyBase.New(parent)
			Me.weekValue = week
		End Sub


		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Dim weekView As UltraWeekView = DirectCast(Me.Control, UltraWeekView)
			weekView.ResolveWeekAppearance(Me.Week, appearance, requestedProps)
		End Sub


		''' <summary>
		''' Initializes the child elements collection.
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			Dim oldElements As UIElementsCollection = Me.ChildElements

			' Clear the old elements collection.
			'
			Me.childElementsCollection = Nothing

			' Create DayAreaUIElements and AppointmentAreaUIElements and add them to 
			' the child elements.
			'
			' MD 1/12/07 - 7.3 Performance
			' Pass in the oldElements instead of Me.ChildElements since the AddDayUIElements method apparently expects that parameter.

			Me.AddDayUIElements(oldElements)

			' Day elements must already be children here. Both the more-activity pass and
			' AddNoteUIElements find days among the current children.
			Dim ultraSchedule As UltraScheduleControlBase = DirectCast(Me.Control, UltraScheduleControlBase)

			' create more activity uie
			'
			If Not ultraSchedule.HideMoreActivityIndicator Then
				Dim child As UIElement
				For Each child In Me.ChildElements
					Dim dayElem As DayUIElement
					If TypeOf child Is DayUIElement Then
						dayElem = TryCast(child, DayUIElement)
						If dayElem.MoreActivityIndicatorVisible Then
							dayElem.AddMoreActivityUIElement()
						End If
					End If
				Next child
			End If

			' Create Note uie's
			Me.AddNoteUIElements(oldElements)

			' bring NoteUIElements to front to display it's containt on top of AppointmentUIElements

			Dim notes As New UIElementsCollection(10)
			' Notes are gathered, removed and appended so they come last in the collection and
			' draw above the appointment elements.
			Dim child2 As UIElement
			For Each child2 In Me.ChildElements
				If TypeOf child2 Is Infragistics.Win.UltraWinSchedule.MonthViewSingle.NoteUIElement Then
					notes.Add(child2)
				End If
			Next child2

			' The index only advances when nothing was removed, because RemoveAt shifts the next
			' element into the current slot.
			Dim index As Integer = 0
			Dim child3 As UIElement
			While index < Me.ChildElements.Count
				If TypeOf Me.ChildElements(index) Is Infragistics.Win.UltraWinSchedule.MonthViewSingle.NoteUIElement Then
					Me.ChildElements.RemoveAt(index)
				Else
					index += 1
				End If
			End While

			For Each child3 In notes
				Me.ChildElements.Add(child3)
			Next child3

		End Sub 'PositionChildElements


		''' <summary>
		''' Rows by columns per day count: 1→1x1, 2→2x1, 3→3x1, 4→2x2, 5→2x2, 6→3x2, 7→3x2. With 5
		''' or 7 days the cells number one fewer than the days, so one cell takes two days.
		''' </summary>
		Private Sub AddDayUIElements(ByVal oldElements As UIElementsCollection)
			Dim weekView As UltraWeekView = DirectCast(Me.Control, UltraWeekView)
			Dim numberOfDays As Integer = weekView.GetNumberOfVisibleDays()

			' If there are no visible days, it is safe to just exit the method.
			'
			If numberOfDays = 0 Then
				' With no visible days nothing is created, and the row and column counts keep
				' their previous values.
				Return
			End If

			' Indicates whether to compress the day in the last row. If the number of days
			' displayed is 5 or 7, compress the Saturday and Sunday days in one row.
			'
			Dim isSaturdaySundayCompressed As Boolean = numberOfDays = 5 OrElse numberOfDays = 7

			Select Case numberOfDays
				Case 1
					Me.numRows = 1
					Me.numCols = 1
					isSaturdaySundayCompressed = False

				Case 2
					Me.numRows = 2
					Me.numCols = 1
					isSaturdaySundayCompressed = False

				Case 3
					Me.numRows = 3
					Me.numCols = 1
					isSaturdaySundayCompressed = False

				Case 4
					Me.numRows = 2
					Me.numCols = 2
					isSaturdaySundayCompressed = False

				Case 5
					Me.numRows = 2
					Me.numCols = 2
					isSaturdaySundayCompressed = True

				Case 6
					Me.numRows = 3
					Me.numCols = 2
					isSaturdaySundayCompressed = False

				Case 7
					Me.numRows = 3
					Me.numCols = 2
					isSaturdaySundayCompressed = True

			End Select

			' First get the rectangles inside the borders. This should give the total area
			' where the day display elements will be placed.
			'
			Dim rcDayArea As Rectangle = Me.RectInsideBorders

			' Compute the width and the height of each day.
			'
			Dim dayWidth As Integer = rcDayArea.Width \ Me.numCols
			' Integer division. The last column and last row take the remainder. Example: height
			' 301 over 3 rows gives 100, 100, 101.
			Dim dayHeight As Integer = rcDayArea.Height \ Me.numRows

			' Get the date of the first visible day to be used in the loop
			'
			Dim currDate As DateTime = weekView.GetFirstVisibleDayAsDateTime()

			' Reset the compressedDayOfWeek instance variable
			'
			Me.compressedDayOfWeek = -1

			' When Saturday and Sunday are both visible, the cell that starts on Saturday is
			' split. Otherwise the bottom-right cell is split.
			Dim isSundaySaturday As Boolean = weekView.IsDayOfWeekVisible(DayOfWeekEnum.Saturday) AndAlso weekView.IsDayOfWeekVisible(DayOfWeekEnum.Sunday)

			Dim maxCol As Integer = Me.numCols - 1
			Dim maxRow As Integer = Me.numRows - 1

			' Initialize the row and column indexes.
			'
			Dim col As Integer
			' Columns are the outer loop, so dates run down column 0 and then down column 1.
			For col = 0 To Me.numCols - 1
				Dim x As Integer = rcDayArea.Left + col * dayWidth
				Dim width As Integer = If(col <> maxCol, dayWidth, rcDayArea.Width - (Me.numCols - 1) * dayWidth)

				' In FirstHalf, column 0 spans the whole width and column 1 gets zero width;
				' SecondHalf is the reverse. Elements are still created for the zero-width column.
				Select Case weekView.WeekDisplayMode
					Case Infragistics.Win.UltraWinSchedule.WeekDisplayMode.FirstHalf
						If col = 0 Then
							x = rcDayArea.Left
							width = rcDayArea.Width
						Else
							width = 0
						End If

					Case Infragistics.Win.UltraWinSchedule.WeekDisplayMode.SecondHalf
						If col = 0 Then
							width = 0
						Else
							x = rcDayArea.Left
							width = rcDayArea.Width
						End If

					Case Infragistics.Win.UltraWinSchedule.WeekDisplayMode.AllVisibleDays
						' Use default values.
				End Select

				Dim row As Integer
				' Each cell takes one date, and a split cell takes two, so the date sequence stays
				' in step with the cells.
				For row = 0 To Me.numRows - 1
					Dim y As Integer = rcDayArea.Top + row * dayHeight
					Dim height As Integer = If(row <> maxRow, dayHeight, rcDayArea.Height - (Me.numRows - 1) * dayHeight)

					' Create the day area rectangle.
					'
					Dim rcDay As New Rectangle(x, y, width, height)

					' Now determine whether this day should be compressed or not.
					'
					If isSaturdaySundayCompressed AndAlso ((isSundaySaturday AndAlso currDate.DayOfWeek = System.DayOfWeek.Saturday) OrElse (Not isSundaySaturday AndAlso row = maxRow AndAlso col = maxCol)) Then
						' If the current day is compressed, create two day elements and change
						' the two dates.
						'
						Dim rcUpDay As Rectangle = rcDay
						' Example: a cell 101 high gives a top half of 50 and a bottom half of 51.
						rcUpDay.Height \= 2
						Dim rcDownDay As New Rectangle(rcDay.Left, rcUpDay.Bottom, rcDay.Width, rcDay.Height - rcUpDay.Height)

						' Create a new day element in the top half of the compressed day.
						'
						CreateDayUIElement(oldElements, currDate, rcUpDay, row, col, DaySizeAndPositionInfo.TopHalfOfRow)

						' Get the next visible date.
						'
						currDate = weekView.GetNextVisibleDay(currDate)

						' Create a new day element in the bottom half of the compressed day
						'
						CreateDayUIElement(oldElements, currDate, rcDownDay, row, col, DaySizeAndPositionInfo.BottomHalfOfRow)

						' Setup the private variable, holding the compressed day of the week.
						'
						Me.compressedDayOfWeek = CShort(currDate.DayOfWeek)
					Else
						' Create the next day
						'
						CreateDayUIElement(oldElements, currDate, rcDay, row, col, DaySizeAndPositionInfo.Normal)
					End If

					' Get the next visible date.
					'
					currDate = weekView.GetNextVisibleDay(currDate)
				Next row
			Next col


		End Sub 'AddDayUIElements


		''' <summary>
		''' Any leftover DayUIElement is taken, whatever date it showed before, and reinitialized
		''' for the new date and position.
		''' </summary>
		Private Sub CreateDayUIElement(ByVal oldElements As UIElementsCollection, ByVal [date] As DateTime, ByVal rect As Rectangle, ByVal row As Integer, ByVal col As Integer, ByVal position As DaySizeAndPositionInfo)
			Dim dayElem As DayUIElement = TryCast(Infragistics.Win.UIElement.ExtractExistingElement(oldElements, GetType(DayUIElement), True), DayUIElement)

			If dayElem Is Nothing Then
				dayElem = New DayUIElement(Me, [date], row, col, position)
			Else
				dayElem.ReInitializeElement([date], row, col, position)
			End If

			' Set the rectangle of the dayElem. The PositionChildElements of the dayElem will
			' automatically be invoked and the child elements (DayHeader and MoreActivityList) 
			' will be positioned.
			'
			dayElem.Rect = rect

			Me.ChildElements.Add(dayElem)
		End Sub 'CreateDayUIElement

		Public ReadOnly Property Week() As Week
			Get
				Return Me.weekValue
			End Get
		End Property

		''' <summary>
		''' Resets the cached counts, so the getters return -1 until PositionChildElements runs
		''' again.
		''' </summary>
		Friend Sub ReInitializeElement(ByVal week As Week, ByVal rect As Rectangle)
			Me.weekValue = week
			Me.Rect = rect
			Me.numRows = -1
			Me.numCols = -1
			Me.compressedDayOfWeek = -1
		End Sub

		''' <summary>
		''' Adjacent borders merge only for the line styles Dashed, Dotted and Solid.
		''' </summary>
		Friend Function CanMergeAdjacentBorders() As Boolean

			Dim weekView As UltraWeekView = DirectCast(Me.Control, UltraWeekView)
			Dim borderStyle As UIElementBorderStyle = weekView.GetResolvedBorderStyleDay()

			If borderStyle = UIElementBorderStyle.Dashed OrElse borderStyle = UIElementBorderStyle.Dotted OrElse borderStyle = UIElementBorderStyle.Solid Then
				Return True
			End If

			Return False
		End Function

		Friend Function GetNumberOfRows() As Integer
			Return Me.numRows
		End Function

		Friend Function GetNumberOfColumns() As Integer
			Return Me.numCols
		End Function

		Friend Function GetCompressedDayOfWeek() As Short
			Return Me.compressedDayOfWeek
		End Function

		''' <summary>
		''' A note gets an element only if its day exists and a DayUIElement for that day is a child
		''' of this area. Notes for days outside the visible week are skipped.
		''' </summary>
		Private Sub AddNoteUIElements(ByVal oldElements As UIElementsCollection)

			Dim monthView As UltraMonthViewSingleBase = TryCast(Me.Control, UltraMonthViewSingleBase)

			'SSP 11/15/06 BR17601 - Optimizations
			'Check for null before accessing the control's calendar info.
			'
			If monthView Is Nothing Then
				Return
			End If

			'SSP 3/19/7 BR17622
			'In a while loop nothing is being incremented in each iteration.
			'But if there are notes we would end up in an infinite loop. So replaced
			'while construct with for construct.
			'
			Dim idx As Integer
			' A For loop, so each note is visited once.
			For idx = 0 To monthView.CalendarInfo.Notes.Count - 1
				Dim thisNote As Note = monthView.CalendarInfo.Notes(idx)
				Dim thisDay As Day = monthView.CalendarInfo.GetDay(thisNote.Date, False)


				If thisDay IsNot Nothing Then
					Dim dayUIElem As DayUIElement = TryCast(Me.GetDescendant(GetType(DayUIElement), thisDay), DayUIElement)

					If dayUIElem IsNot Nothing Then
						' Old note elements are reused only when they match this note, so each
						' note keeps its own element.
						Dim noteElem As Infragistics.Win.UltraWinSchedule.MonthViewSingle.NoteUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(Infragistics.Win.UltraWinSchedule.MonthViewSingle.NoteUIElement), True, thisNote), Infragistics.Win.UltraWinSchedule.MonthViewSingle.NoteUIElement)

						If noteElem Is Nothing Then
							noteElem = New Infragistics.Win.UltraWinSchedule.MonthViewSingle.NoteUIElement(Me, thisNote)
						End If

						' The rectangle starts empty here; this method does not position it.
						noteElem.Rect = Rectangle.Empty
						Me.ChildElements.Add(noteElem)

					End If
				End If
			Next idx
		End Sub 'AddNoteUIElements

	End Class

End Namespace
