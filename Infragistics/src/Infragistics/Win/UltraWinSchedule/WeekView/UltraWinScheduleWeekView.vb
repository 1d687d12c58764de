#Region "imports"
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Win
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinSchedule
#End Region ' imports

Namespace Infragistics.Win.UltraWinSchedule.WeekView

#Region "KeyActionMapping"

	''' <summary>
	''' Typed wrapper over the base mapping. The base stores the key, action, states and special
	''' keys, and these properties cast them to week view types.
	''' </summary>
	Public Class KeyActionMapping
		Inherits KeyActionMappingBase

		Public Sub New(ByVal keyCode As Keys, ByVal actionCode As UltraWeekViewAction, ByVal stateDisallowed As UltraWeekViewState, ByVal stateRequired As UltraWeekViewState, ByVal specialKeysDisallowed As SpecialKeys, ByVal specialKeysRequired As SpecialKeys)
			MyBase.New(keyCode, actionCode, stateDisallowed, stateRequired, specialKeysDisallowed, specialKeysRequired)
		End Sub

#Region "ActionCode"

		Public Property ActionCode() As UltraWeekViewAction
			Get
				Return CType(MyBase.ActionCode, Infragistics.Win.UltraWinSchedule.WeekView.UltraWeekViewAction)
			End Get
			Set(ByVal value As UltraWeekViewAction)
				' Only values with a defined name in UltraWeekViewAction pass. A cast integer
				' without a name throws.
				If Not [Enum].IsDefined(GetType(UltraWeekViewAction), value) Then
					Throw New ArgumentException(SR.GetString("LE_ArgumentException_109"))
				End If

				MyBase.ActionCode = value
			End Set
		End Property

#End Region ' ActionCode

#Region "StateDisallowed"

		Public Property StateDisallowed() As UltraWeekViewState
			Get
				Return CType(MyBase.StateDisallowed, Infragistics.Win.UltraWinSchedule.WeekView.UltraWeekViewState)
			End Get
			Set(ByVal value As UltraWeekViewState)
				' Unlike ActionCode, the state setters pass values to the base without validation.
				MyBase.StateDisallowed = value
			End Set
		End Property

#End Region ' StateDisallowed

#Region "StateRequired"

		Public Property StateRequired() As UltraWeekViewState
			Get
				Return CType(MyBase.StateRequired, Infragistics.Win.UltraWinSchedule.WeekView.UltraWeekViewState)
			End Get
			Set(ByVal value As UltraWeekViewState)
				MyBase.StateRequired = value
			End Set
		End Property

#End Region ' StateRequired

	End Class

#End Region ' KeyActionMapping

#Region "DayUIElement"
	Partial Public Class DayUIElement
		Inherits UIElement

		''' <summary>
		''' defaultPadding is added to the measured caption width. Times horizontalPadding, it is
		''' trimmed from each side of every activity rect. interActivityPadding is the gap left
		''' below each activity.
		''' </summary>
		Private defaultPadding As Integer
		Private interActivityPadding As Integer
		Private horizontalPadding As Integer

#Region "Properties"

#Region "Date"
		Private m_date As DateTime
		Public ReadOnly Property [Date]() As DateTime
			Get
				Return Me.m_date
			End Get
		End Property

#End Region ' Date

#Region "Day"
		Private m_day As Day

		Public ReadOnly Property Day() As Day
			Get
				' Resolved through CalendarInfo on first read and cached, so later reads return
				' the same instance.
				If Nothing Is Me.m_day Then
					Dim ultWeekView As UltraWeekView = DirectCast(Me.Control, UltraWeekView)
					Me.m_day = ultWeekView.CalendarInfo.GetDay(Me.m_date, True)
				End If
				Return Me.m_day
			End Get
		End Property

#End Region ' Day

		Public Overrides Function GetContext(ByVal type As System.Type, ByVal checkParentElements As Boolean) As Object
			If type Is GetType(Day) Then
				Return Me.Day
			End If

			If checkParentElements AndAlso Me.Parent IsNot Nothing Then
				Return Me.Parent.GetContext(type)
			End If

			Return Nothing
		End Function

		Protected Overrides Function ContinueDescendantSearch(ByVal type As System.Type, ByVal contexts() As Object) As Boolean
			If contexts Is Nothing Then
				Return True
			End If

			For i As Integer = 0 To contexts.Length - 1
				If TypeOf contexts(i) Is DateTime Then
					' Only the first DateTime or Day context is looked at. The answer depends on
					' it alone, and any later contexts are not checked.
					Return Me.m_date.Date = DirectCast(contexts(i), DateTime).Date
				ElseIf TypeOf contexts(i) Is Day Then
					' When the Day has not been resolved yet, matching by date avoids reading the
					' Day property, which would look it up.
					If Nothing IsNot Me.m_day Then
						Return (Me.m_day Is contexts(i))
					Else
						Return DirectCast(contexts(i), Day).Date = Me.m_date.Date
					End If
				End If
			Next i

			Return True
		End Function

		Public Overrides ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
			Get
				Dim uscb As UltraScheduleControlBase = TryCast(Me.Control, UltraScheduleControlBase)

				' When the control uses alternate selected date ranges, the alternate item is
				' selected instead of the Day itself.
				If uscb IsNot Nothing AndAlso uscb.UseAlternateSelectedDateRanges Then
					Return Me.Day.AlternateSelectableItem
				Else
					Return Me.Day
				End If
			End Get
		End Property

#Region "Position"
		Private m_position As DaySizeAndPositionInfo
		Friend ReadOnly Property Position() As DaySizeAndPositionInfo
			Get
				Return Me.m_position
			End Get
		End Property ' Position
#End Region 'Position

#Region "Column"
		Private col As Integer
		Friend ReadOnly Property Column() As Integer
			Get
				Return Me.col
			End Get
		End Property

#End Region ' Column

#Region "Row"
		Private m_row As Integer
		Friend ReadOnly Property Row() As Integer
			Get
				Return Me.m_row
			End Get
		End Property

#End Region ' Row

#Region "ActivityArea"
		Private m_activityArea As Rectangle
#End Region ' ActivityArea

#Region "MoreActivityIndicatorVisible"
		''' <summary>
		''' Set to True by the Add methods when an activity does not fit in the remaining activity
		''' area.
		''' </summary>
		Private m_moreActivityIndicatorVisible As Boolean
		Public Property MoreActivityIndicatorVisible() As Boolean
			Get
				Return Me.m_moreActivityIndicatorVisible
			End Get
			Set(ByVal Value As Boolean)
				Me.m_moreActivityIndicatorVisible = Value
			End Set
		End Property
#End Region ' MoreActivityIndicatorVisible

#Region "BorderStyle"
		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				Dim weekView As UltraWeekView = CType(Me.Control, UltraWeekView)
				Return weekView.GetResolvedBorderStyleDay()
			End Get
		End Property
#End Region ' BorderStyle

#Region "BorderSides"
		Public Overrides ReadOnly Property BorderSides() As Border3DSide
			Get
				' A None border style yields zero sides, which means no edge is drawn regardless
				' of position.
				If Me.BorderStyle = UIElementBorderStyle.None Then
					Return CType(0, Border3DSide)
				Else
					Return Me.GetBorderSides()
				End If
			End Get
		End Property ' BorderSides
#End Region ' BorderSides

#Region "ClipChildren"
		Protected Overrides ReadOnly Property ClipChildren() As Boolean
			Get
				Return False
			End Get
		End Property

#End Region ' ClipChildren

#End Region ' Properties

#Region "InitAppearance"
		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Dim weekView As UltraWeekView = CType(Me.Control, UltraWeekView)
			' Appearance is resolved by the control for this date and owner, so the cell holds no
			' appearance of its own.
			weekView.ResolveDayAppearance(Me.Date, appearance, requestedProps, Me.Owner)
		End Sub
#End Region

#Region "GetDisplayString"
		Private Function GetDisplayString() As String
			Dim s As String = String.Empty
			Dim formatString As String
			Dim weekView As UltraWeekView = CType(Me.Control, UltraWeekView)
			' Only Automatic measures the cell. Full, Medium and Short use a fixed pattern at any
			' width, and any other style returns an empty string.
			If weekView.DayDisplayStyle = DayDisplayStyleEnum.Automatic Then

				formatString = Me.GetFormatString()
				' A lone "d" is a .NET standard format (the short date), not the day-of-month
				' specifier, so the day number is taken from Date.Day instead.
				If "d".Equals(formatString) Then
					s = Me.Date.Day.ToString()
				Else
					s = Me.Date.ToString(formatString)
				End If

				Return s
			ElseIf weekView.DayDisplayStyle = DayDisplayStyleEnum.Full Then
				' Use the long date pattern for the current culture
				formatString = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.LongDatePattern

				' Use the REAL day of the week name instead of hard coding "dddd" in the 
				' format string. This is especially important for Arabic. 
				'
				UltraScheduleControlBase.StripYearPortionFromFormatString(formatString)
				UltraScheduleControlBase.CleanFormatString(formatString)


				UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)

				weekView.ApplyDayOfWeekDescriptionToFormatString(Me.Date, formatString)
				weekView.ApplyMonthOfYearDescriptionToFormatString(Me.Date, formatString)

				Return Me.Date.ToString(formatString)
			ElseIf weekView.DayDisplayStyle = DayDisplayStyleEnum.Medium Then
				' Use the long date pattern for the current culture
				formatString = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.LongDatePattern

				UltraScheduleControlBase.StripYearPortionFromFormatString(formatString)

				UltraScheduleControlBase.CleanFormatString(formatString)

				' Use the REAL day of the week name instead of hard coding "dddd" in the 
				' format string. This is especially important for Arabic. 
				'
				UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)
				UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("MMMM", "MMM", formatString)

				UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)
				' Strip off all the literals if there are any as they won't be measureable.
				'
				UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)

				weekView.ApplyDayOfWeekDescriptionToFormatString(Me.Date, formatString)
				weekView.ApplyMonthOfYearDescriptionToFormatString(Me.Date, formatString)

				Return Me.Date.ToString(formatString)
			ElseIf weekView.DayDisplayStyle = DayDisplayStyleEnum.Short Then
				' Use the long date pattern for the current culture
				formatString = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.LongDatePattern

				UltraScheduleControlBase.StripYearPortionFromFormatString(formatString)

				UltraScheduleControlBase.CleanFormatString(formatString)

				' Use the REAL day of the week name instead of hard coding "dddd" in the 
				' format string. This is especially important for Arabic. 
				'
				UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)
				' Drops every month specifier, matching the last tier of the automatic sizing.
				UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("M", String.Empty, formatString)

				UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)
				UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("dddd", "ddd", formatString)

				UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)
				' Get rid of the comma if there is any.
				'
				UltraScheduleControlBase.ReplaceIfNotInsideLiteralString(",", String.Empty, formatString)
				' Collapse 2 spaces to 1.
				'
				UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("  ", " ", formatString)

				weekView.ApplyDayOfWeekDescriptionToFormatString(Me.Date, formatString)
				weekView.ApplyMonthOfYearDescriptionToFormatString(Me.Date, formatString)

				Return Me.Date.ToString(formatString)
			End If

			Return s

		End Function ' GetDisplayString()


#End Region ' GetDisplayString


#Region "GetFormatString"
		''' <summary>
		''' Tries up to three patterns, longest first, built from the culture's long date pattern
		''' without the year. They are the full pattern, then the same pattern with abbreviated
		''' month names, then one with no month, abbreviated weekday names, no commas and single
		''' spaces. The first one whose measured text fits is returned.
		''' </summary>
		Private Function GetFormatString() As String
			Dim uv As UltraWeekView = TryCast(Me.Control, UltraWeekView)
			Dim rectInsideBorders As Rectangle = Me.RectInsideBorders

			Dim formatString As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.LongDatePattern

			' Use the REAL day of the week name instead of hard coding "dddd" in the 
			' format string. This is especially important for Arabic. 
			'
			UltraScheduleControlBase.StripYearPortionFromFormatString(formatString)

			Dim sizingFormatString As String = String.Empty
			UltraScheduleControlBase.CleanFormatString(formatString)
			' Use the REAL day of the week name instead of hard coding "dddd" in the 
			' format string. This is especially important for Arabic. 
			'
			UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)

			UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)

			' Strip off all the literals if there are any as they won't be measureable.
			sizingFormatString = formatString
			' Day and month descriptions go onto a copy for measuring, so formatString stays open
			' to the later replacements if this tier does not fit.
			uv.ApplyDayOfWeekDescriptionToFormatString(Me.Date, sizingFormatString)
			uv.ApplyMonthOfYearDescriptionToFormatString(Me.Date, sizingFormatString)

			Dim testString As String = Me.Date.ToString(sizingFormatString)

			Dim textSize As Size = uv.MeasureString(testString, Me)

			' The caption must fit strictly inside the borders less 2 pixels, counting
			' defaultPadding. With 100 pixels inside the borders and defaultPadding 4, text up to
			' 93 pixels wide fits, since 93 + 4 < 98.
			If textSize.Width + Me.defaultPadding < rectInsideBorders.Width - 2 Then
				uv.ApplyDayOfWeekDescriptionToFormatString(Me.Date, formatString)
				uv.ApplyMonthOfYearDescriptionToFormatString(Me.Date, formatString)
				Return formatString
			End If

			UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("MMMM", "MMM", formatString)

			UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)
			' Strip off all the literals if there are any as they won't be measureable.
			sizingFormatString = formatString
			uv.ApplyDayOfWeekDescriptionToFormatString(Me.Date, sizingFormatString)
			uv.ApplyMonthOfYearDescriptionToFormatString(Me.Date, sizingFormatString)

			testString = Me.Date.ToString(sizingFormatString)

			textSize = uv.MeasureString(testString, Me)

			If textSize.Width + Me.defaultPadding < rectInsideBorders.Width - 2 Then
				uv.ApplyDayOfWeekDescriptionToFormatString(Me.Date, formatString)
				uv.ApplyMonthOfYearDescriptionToFormatString(Me.Date, formatString)
				Return formatString
			End If

			' Every "M" outside literals is replaced, so all month specifiers (M, MM, MMM) are
			' dropped, not only one.
			UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("M", String.Empty, formatString)

			UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)
			UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("dddd", "ddd", formatString)

			UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)
			' Get rid of the comma if there is any.
			'
			UltraScheduleControlBase.ReplaceIfNotInsideLiteralString(",", String.Empty, formatString)
			' Collapse 2 spaces to 1.
			'
			UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("  ", " ", formatString)

			sizingFormatString = formatString
			uv.ApplyDayOfWeekDescriptionToFormatString(Me.Date, sizingFormatString)
			uv.ApplyMonthOfYearDescriptionToFormatString(Me.Date, sizingFormatString)

			testString = Me.Date.ToString(sizingFormatString)

			textSize = uv.MeasureString(testString, Me)

			If textSize.Width + Me.defaultPadding < rectInsideBorders.Width - 2 Then
				uv.ApplyDayOfWeekDescriptionToFormatString(Me.Date, formatString)
				uv.ApplyMonthOfYearDescriptionToFormatString(Me.Date, formatString)
				Return formatString
			End If

			' If even the shortest pattern does not fit, it is still returned, and the caption may
			' be clipped.
			Return formatString
		End Function

#End Region

#Region "GetBorderSides"
		Private Function GetBorderSides() As Border3DSide
			Dim weekView As UltraWeekView = CType(Me.Control, UltraWeekView)
			Dim weekArea As WeekAreaUIElement = CType(Me.Parent, WeekAreaUIElement)
			Dim sides As Border3DSide = Border3DSide.All
			If weekView.BorderStyle = UIElementBorderStyle.None Then
				' Turn off the right border unless this is the last column
				If Me.col <> weekArea.GetNumberOfColumns() - 1 Then
					sides = sides And Not Border3DSide.Right
				End If

				' In the lower half of a split row the bottom border is kept. A cell in the top
				' half leaves its bottom to the cell below it.
				If Me.m_row <> weekArea.GetNumberOfRows() - 1 OrElse Me.Position = DaySizeAndPositionInfo.TopHalfOfRow Then
					sides = sides And Not Border3DSide.Bottom
				End If
			ElseIf weekArea.CanMergeAdjacentBorders() Then

				' turn off the left if this is the first column
				If Me.col = 0 Then
					sides = sides And Not Border3DSide.Left
				End If

				' turn off the top if this is the first row
				If Me.m_row = 0 Then
					sides = sides And Not Border3DSide.Top
				End If

				' Turn off right always;  We will draw the border for every other (thats why we keep the left border - to eliminate the boarder
				' from the left)
				sides = sides And Not Border3DSide.Right
				' Turn off the bottom always;  We will draw the border for every other
				sides = sides And Not Border3DSide.Bottom
			End If
			Return sides

		End Function

#End Region ' GetBorderSides




#Region "CreateDayNumberUIElement"
		''' <summary>
		''' Reuses a DayNumberUIElement from oldElements when there is one, otherwise creates it,
		''' and then sets the cell's Enabled state from the calendar.
		''' </summary>
		Private Sub CreateDayNumberUIElement(ByVal oldElements As UIElementsCollection, ByVal rect As Rectangle, ByVal displayString As String)
			' Create the DayNumberUIElement
			'
			Dim elem As DayNumberUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(DayNumberUIElement), True), DayNumberUIElement)
			If elem Is Nothing Then
				elem = New DayNumberUIElement(Me, displayString)
			Else
				elem.ReInitializeElement(displayString)
			End If
			elem.Rect = rect
			Me.ChildElements.Add(elem)

			Dim weekView As UltraWeekView = CType(Me.Control, UltraWeekView)

			'Do this only after adding the element to the child element collection.
			'Otherwise, enabled will return false, because the collection is empty.
			'
			If (Not weekView.CalendarInfo.IsDateEnabled(Me.Date)) Then
				Me.Enabled = False
			Else
				Me.Enabled = True
			End If


		End Sub
#End Region ' CreateDayNumberUIElement


#Region "AddHolidayUIElement"
		Private Sub AddHolidayUIElement(ByVal oldElements As UIElementsCollection, ByVal holidayItem As Holiday)
			' An item already drawn in this cell is skipped, so a repeated pass neither duplicates
			' it nor shrinks the activity area twice.
			If Me.ElementAlreadyExists(holidayItem) Then
				Return
			End If

			Dim weekView As UltraWeekView = CType(Me.Control, UltraWeekView)

			' Holidays longer than one day get the multi-day element, which is told whether this
			' cell holds the first and last day.
			If holidayItem.NumberOfDays > 1 Then
				Me.AddMultiDayHolidayUIElement(oldElements, holidayItem)
			Else
				Me.AddSingleDayHolidayUIElement(oldElements, holidayItem)
			End If
		End Sub
#End Region

#Region "AddAppointmentUIElement"
		Private Sub AddAppointmentUIElement(ByVal oldElements As UIElementsCollection, ByVal appointmentItem As Appointment)
			If Me.ElementAlreadyExists(appointmentItem) Then
				Return
			End If

			Dim weekView As UltraWeekView = CType(Me.Control, UltraWeekView)

			If appointmentItem.IsMultiDay Then
				Me.AddMultiDayAppointmentUIElement(oldElements, appointmentItem)
			Else
				Me.AddSingleDayAppointmentUIElement(oldElements, appointmentItem)
			End If

		End Sub
#End Region

#Region "AddNoteUIElement"
		Private Sub AddNoteUIElement(ByVal oldElements As UIElementsCollection, ByVal noteItem As Note)
			If Me.ElementAlreadyExists(noteItem) Then
				Return
			End If

			Dim uv As UltraWeekView = CType(Me.Control, UltraWeekView)


			' Calculate the height necessary to display the note
			Dim noteRectHeight As Integer = uv.GetNoteRectHeight(noteItem)

			Dim waUI As WeekAreaUIElement = TryCast(Me.Parent, WeekAreaUIElement)
			' The note element is looked up among the week area's descendants, not created here.
			' This method only sizes that element or removes it.
			Dim noteElement As Infragistics.Win.UltraWinSchedule.MonthViewSingle.NoteUIElement = TryCast(waUI.GetDescendant(GetType(Infragistics.Win.UltraWinSchedule.MonthViewSingle.NoteUIElement), noteItem), Infragistics.Win.UltraWinSchedule.MonthViewSingle.NoteUIElement)

			' If there's not enough room to show the note, then we will need to show the "more activities" indicator
			If noteRectHeight > Me.ActivityArea.Height Then
				Me.MoreActivityIndicatorVisible = True

				' If we are not showing the note, then make sure we delete the note element
				If (Not noteElement Is Nothing) AndAlso waUI.ChildElements.Contains(noteElement) Then
					waUI.ChildElements.Remove(noteElement)
				End If
				Return
			End If

			' Create the rect for the note element
			Dim noteElementRect As New Rectangle(Me.ActivityArea.Left, Me.ActivityArea.Top, Me.ActivityArea.Width, noteRectHeight)
			' The width shrinks by defaultPadding * horizontalPadding on each side, and the height
			' is unchanged. With defaultPadding 2 and horizontalPadding 1, a 100-wide area becomes
			' 96 wide, starting 2 pixels further right.
			noteElementRect.Inflate(Me.defaultPadding * -1 * Me.horizontalPadding, 0)

			' If the note is in edit mode, then make sure the note element is big enough to hold the plus minus toggle
			'
			If uv.IsDefaultEditorInUse(noteItem) AndAlso uv.EditorInfoProvider.IsActivityInEditMode(noteItem) Then
				' In edit mode the rect may grow past the cell to the editor's minimum size.
				' ClipChildren returns False, so the overflow is not clipped.
				Dim w As Integer = Math.Max(noteElementRect.Width, Note.EDIT_MODE_RECT_WIDTH)
				Dim h As Integer = Math.Max(noteElementRect.Height, Note.EDIT_MODE_RECT_HEIGHT)
				noteElementRect = New Rectangle(noteElementRect.Left, noteElementRect.Top, w, h)
				Me.VerifyNoteUIElementRect(noteElementRect)
			End If

			' Give the note element its rect
			noteElement.Rect = noteElementRect

			' We shrink the availableRect.Height by noteRectHeight and interActivityPadding so that the next activity
			' will shift down below this activity properly.
			Me.DecreaseActivityAreaHeight(noteRectHeight + Me.interActivityPadding)
		End Sub
#End Region

#Region "AddMultiDayHolidayUIElement"
		Private Sub AddMultiDayHolidayUIElement(ByVal oldElements As UIElementsCollection, ByVal holidayItem As Holiday)
			Dim uv As UltraWeekView = CType(Me.Control, UltraWeekView)


			Dim holidayRectHeight As Integer = uv.GetHolidayRectHeight(holidayItem)

			' If there's not enough room to show the holiday, then we will need to show the "more activities" indicator
			'
			If holidayRectHeight > Me.ActivityArea.Height Then
				Me.MoreActivityIndicatorVisible = True
				Return
			End If

			' Create the multi-day holiday ui element
			'
			Dim startHoliday As DateTime = uv.RemoveTime(holidayItem.StartDate)
			Dim endHoliday As DateTime = uv.RemoveTime(holidayItem.EndDate)
			Dim thisDay As DateTime = uv.RemoveTime(Me.Date)
			Dim containsStartHoliday As Boolean = False
			Dim containsEndHoliday As Boolean = False
			' The start and end flags compare against Me.Date. A time part on Me.Date would make
			' both false.
			If startHoliday = Me.Date Then
				containsStartHoliday = True
			End If
			If endHoliday = Me.Date Then
				containsEndHoliday = True
			End If

			' An element is reused from oldElements when one of that type exists for this holiday,
			' and it is reinitialised with this cell's start and end flags.
			Dim elem As Infragistics.Win.UltraWinSchedule.MonthViewSingle.MultiDayHolidayUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(Infragistics.Win.UltraWinSchedule.MonthViewSingle.MultiDayHolidayUIElement), True, holidayItem), Infragistics.Win.UltraWinSchedule.MonthViewSingle.MultiDayHolidayUIElement)
			If elem Is Nothing Then
				elem = New Infragistics.Win.UltraWinSchedule.MonthViewSingle.MultiDayHolidayUIElement(Me, holidayItem, containsStartHoliday, containsEndHoliday)
			Else
				elem.Initialize(holidayItem, containsStartHoliday, containsEndHoliday)
			End If

			' Calculate the rectangle for the holiday element and give it to it
			'
			Dim rect As New Rectangle(Me.ActivityArea.Left, Me.ActivityArea.Top, Me.ActivityArea.Width, holidayRectHeight)
			' Multiply Me.defaultPadding with -1.
			'
			rect.Inflate(Me.defaultPadding * -1 * Me.horizontalPadding, 0)

			elem.Rect = rect
			Me.ChildElements.Add(elem)
			' We shrink the availableRect.Height by holidayRectHeight and interActivityPadding so that the next activity
			' will shift down below this activity properly.
			Me.DecreaseActivityAreaHeight(holidayRectHeight + Me.interActivityPadding)
		End Sub
#End Region

#Region "AddSingleDayHolidayUIElement"
		Private Sub AddSingleDayHolidayUIElement(ByVal oldElements As UIElementsCollection, ByVal holidayItem As Holiday)
			Dim uv As UltraWeekView = CType(Me.Control, UltraWeekView)

			Dim holidayRectHeight As Integer = uv.GetHolidayRectHeight(holidayItem)

			' If there's not enough room to show the holiday, then we will need to show the "more activities" indicator
			'
			If holidayRectHeight > Me.ActivityArea.Height Then
				Me.MoreActivityIndicatorVisible = True
				Return
			End If

			' Create the single-day holiday ui element
			'
			Dim elem As Infragistics.Win.UltraWinSchedule.MonthViewSingle.SingleDayHolidayUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(Infragistics.Win.UltraWinSchedule.MonthViewSingle.SingleDayHolidayUIElement), True, holidayItem), Infragistics.Win.UltraWinSchedule.MonthViewSingle.SingleDayHolidayUIElement)
			If elem Is Nothing Then
				elem = New Infragistics.Win.UltraWinSchedule.MonthViewSingle.SingleDayHolidayUIElement(Me, holidayItem)
			End If

			' Calculate the rectandgle for the holiday element and give it to it
			'
			Dim rect As New Rectangle(Me.ActivityArea.Left, Me.ActivityArea.Top, Me.ActivityArea.Width, holidayRectHeight)
			' Multiply Me.defaultPadding with -1.
			'
			rect.Inflate(Me.defaultPadding * -1 * Me.horizontalPadding, 0)

			elem.Rect = rect
			Me.ChildElements.Add(elem)
			' We shrink the availableRect.Height by holidayRectHeight and interActivityPadding so that the next activity
			' will shift down below this activity properly.
			Me.DecreaseActivityAreaHeight(holidayRectHeight + Me.interActivityPadding)
		End Sub
#End Region

#Region "AddMultiDayAppointmentUIElement"
		Private Sub AddMultiDayAppointmentUIElement(ByVal oldElements As UIElementsCollection, ByVal appointmentItem As Appointment)
			Dim uv As UltraWeekView = CType(Me.Control, UltraWeekView)

			Dim calInfo As UltraCalendarInfo = uv.CalendarInfo

			Dim appointmentRectHeight As Integer = uv.GetAppointmentRectHeight(appointmentItem)

			' If there's not enough room to show the appointment, then we will need to show the "more activities" indicator
			'
			If appointmentRectHeight > Me.ActivityArea.Height Then
				Me.MoreActivityIndicatorVisible = True
				Return
			End If

			' Create the multi-day appointment ui element
			'
			Dim startAppointment As DateTime = appointmentItem.StartDateTime
			Dim endAppointment As DateTime = appointmentItem.EndDateTime
			Dim thisDay As DateTime = Me.Date

			calInfo.ApplyLogicalDayOffset(thisDay)

			Dim tomorrow As DateTime = thisDay.AddDays(1)
			' The start must fall in [thisDay, tomorrow), but the end may equal tomorrow, so a
			' timed appointment ending at the next midnight counts as ending in this cell.
			Dim containsStartAppointment As Boolean = startAppointment >= thisDay AndAlso startAppointment < tomorrow
			Dim containsEndAppointment As Boolean = endAppointment >= thisDay AndAlso endAppointment <= tomorrow

			' For an all-day event, an end exactly at the next midnight does not count as ending
			' in this cell.
			If containsEndAppointment AndAlso appointmentItem.AllDayEvent AndAlso (endAppointment = tomorrow) Then
				containsEndAppointment = False
			End If

			Dim elem As Infragistics.Win.UltraWinSchedule.MonthViewSingle.MultiDayAppointmentUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(Infragistics.Win.UltraWinSchedule.MonthViewSingle.MultiDayAppointmentUIElement), True, appointmentItem), Infragistics.Win.UltraWinSchedule.MonthViewSingle.MultiDayAppointmentUIElement)
			If elem Is Nothing Then
				elem = New Infragistics.Win.UltraWinSchedule.MonthViewSingle.MultiDayAppointmentUIElement(Me, appointmentItem, containsStartAppointment, containsEndAppointment)
			Else
				elem.Initialize(appointmentItem, containsStartAppointment, containsEndAppointment)
			End If

			' Calculate the rectandgle for the appointment element and give it to it
			'
			Dim availableRect As Rectangle = Me.ActivityArea
			' Calculate the height necessary to display the appointment
			availableRect.Height = appointmentRectHeight
			' Same horizontal trim as the other activities, applied to a copy of the activity area
			' whose height is cut to the appointment's height.
			availableRect.Inflate(Me.defaultPadding * -1 * Me.horizontalPadding, 0)

			elem.Rect = availableRect
			Me.ChildElements.Add(elem)
			' We shrink the availableRect.Height by appointmentRectHeight and
			' interActivityPadding so that the next activity will shift down below
			' this activity properly.
			Me.DecreaseActivityAreaHeight(appointmentRectHeight + Me.interActivityPadding)
		End Sub
#End Region

#Region "AddSingleDayAppointmentUIElement"
		Private Sub AddSingleDayAppointmentUIElement(ByVal oldElements As UIElementsCollection, ByVal appointmentItem As Appointment)
			Dim uv As UltraWeekView = CType(Me.Control, UltraWeekView)

			Dim appointmentRectHeight As Integer = uv.GetAppointmentRectHeight(appointmentItem)

			' If there's not enough room to show the appointment, then we will need to show the "more activities" indicator
			'
			If appointmentRectHeight > Me.ActivityArea.Height Then
				Me.MoreActivityIndicatorVisible = True
				Return
			End If

			' Create the single-day appointment ui element
			'
			Dim elem As Infragistics.Win.UltraWinSchedule.MonthViewSingle.SingleDayAppointmentUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(Infragistics.Win.UltraWinSchedule.MonthViewSingle.SingleDayAppointmentUIElement), True, appointmentItem), Infragistics.Win.UltraWinSchedule.MonthViewSingle.SingleDayAppointmentUIElement)
			If elem Is Nothing Then
				elem = New Infragistics.Win.UltraWinSchedule.MonthViewSingle.SingleDayAppointmentUIElement(Me, appointmentItem)
			End If

			' Calculate the rectandgle for the appointment element and give it to it
			Dim rect As New Rectangle(Me.ActivityArea.Left, Me.ActivityArea.Top, Me.ActivityArea.Width, appointmentRectHeight)
			' Multiply Me.defaultPadding with -1.
			'
			rect.Inflate(Me.defaultPadding * -1 * Me.horizontalPadding, 0)

			elem.Rect = rect
			Me.ChildElements.Add(elem)
			' We shrink the availableRect.Height by appointmentRectHeight and interActivityPadding so that the next activity
			' will shift down below this activity properly.
			Me.DecreaseActivityAreaHeight(appointmentRectHeight + Me.interActivityPadding)
		End Sub
#End Region

#Region "DoesActivityIncludeThisDay"
		' The activity can be an appointment, a holiday or a note object.
		Private Function DoesActivityIncludeThisDay(ByVal activity As Object) As Boolean
			' Accepts a holiday, appointment or note. Any other object gives False.
			Dim uv As UltraWeekView = CType(Me.Control, UltraWeekView)

			Dim thisDay As DateTime = uv.RemoveTime(Me.Date)
			' Check if this is only 1 day
			'
			If TypeOf activity Is Holiday Then
				Dim holidayItem As Holiday = TryCast(activity, Holiday)
				' Both ends are inclusive, so the holiday shows on its start and end dates.
				If thisDay >= holidayItem.StartDate AndAlso thisDay <= holidayItem.EndDate Then
					Return True
				End If
			End If
			If TypeOf activity Is Appointment Then
				Dim appointmentItem As Appointment = TryCast(activity, Appointment)

				' If it's a non all-day event then don't come in the second day.
				' 
				If Not appointmentItem.AllDayEvent AndAlso thisDay = appointmentItem.EndDateTime Then
					If appointmentItem.EndDateTime = appointmentItem.EndDateTime.Date AndAlso appointmentItem.StartDateTime <> appointmentItem.EndDateTime Then
						Return False
					End If
				End If

				If thisDay >= uv.RemoveTime(appointmentItem.StartDateTime) AndAlso thisDay <= uv.RemoveTime(appointmentItem.EndDateTime) Then
					Return True
				End If
			End If
			If TypeOf activity Is Note Then
				Dim noteItem As Note = TryCast(activity, Note)
				If uv.RemoveTime(noteItem.Date) = thisDay Then
					Return True
				End If
			End If
			Return False
		End Function
#End Region

#Region "AddMoreActivityUIElement"
		Friend Sub AddMoreActivityUIElement()
			' Check if the element already exists
			'
			For Each e As UIElement In Me.Parent.ChildElements
				If TypeOf e Is Infragistics.Win.UltraWinSchedule.MonthViewSingle.MoreActivityIndicatorUIElement Then
					Dim indicatorElement As Infragistics.Win.UltraWinSchedule.MonthViewSingle.MoreActivityIndicatorUIElement = TryCast(e, Infragistics.Win.UltraWinSchedule.MonthViewSingle.MoreActivityIndicatorUIElement)
					If indicatorElement.Date.Date = Me.Date.Date Then
						Return
					End If
				End If
			Next e
			' Created new each time it is missing, not taken from old elements.
			Dim moreActivityIndicator As New Infragistics.Win.UltraWinSchedule.MonthViewSingle.MoreActivityIndicatorUIElement(Me.Parent, Me.Date)
			Me.Parent.ChildElements.Add(moreActivityIndicator)

		End Sub
#End Region ' AddMoreActivityUIElement

#Region "GetDayNumberUIElement"
		Private Function GetDayNumberUIElement() As DayNumberUIElement
			For Each e As UIElement In Me.ChildElements
				If TypeOf e Is DayNumberUIElement Then
					Return TryCast(e, DayNumberUIElement)
				End If
			Next e
			Return Nothing
		End Function
#End Region

#Region "GetImageHeight"
		Private Function GetImageHeight() As Integer

			Dim uvw As UltraWeekView = TryCast(Me.Control, UltraWeekView)
			' Returns 0 when the control is not a week view or the resolved day header appearance
			' has no image.
			If uvw Is Nothing Then Return 0


			Dim daynumAppearance As New AppearanceData

			Dim requestedProps As AppearancePropFlags = AppearancePropFlags.Image

			uvw.ResolveDayHeaderAppearance(Me.Date, daynumAppearance, requestedProps)

			Dim img As Image = TryCast(daynumAppearance.Image, Image)
			If img Is Nothing Then
				Return 0
			Else

				Return img.Height

			End If


		End Function
#End Region ' GetImageHeight

#Region "DayNumberUIElement"
		Private ReadOnly Property DayNumberUIElement() As DayNumberUIElement
			Get
				Return TryCast(Me.GetDescendant(GetType(DayNumberUIElement)), DayNumberUIElement)
			End Get
		End Property
#End Region ' DayNumberUIElement

#Region "ElementAlreadyExists"
		''' <summary>
		''' Only this cell's own descendants are searched, by element type and the item as context.
		''' </summary>
		Private Function ElementAlreadyExists(ByVal context As Object) As Boolean
			If Not (TypeOf context Is Appointment OrElse TypeOf context Is Holiday OrElse TypeOf context Is Note) Then
				Return False
			End If

			If TypeOf context Is Holiday Then
				Dim holidayItem As Holiday = TryCast(context, Holiday)
				If Not (Me.GetDescendant(GetType(Infragistics.Win.UltraWinSchedule.MonthViewSingle.SingleDayHolidayUIElement), holidayItem) Is Nothing) Then
					Return True
				End If
				If Not (Me.GetDescendant(GetType(Infragistics.Win.UltraWinSchedule.MonthViewSingle.MultiDayHolidayUIElement), holidayItem) Is Nothing) Then
					Return True
				End If
				Return False
			End If

			If TypeOf context Is Appointment Then
				Dim appointmentItem As Appointment = TryCast(context, Appointment)
				If Not (Me.GetDescendant(GetType(Infragistics.Win.UltraWinSchedule.MonthViewSingle.SingleDayAppointmentUIElement), appointmentItem) Is Nothing) Then
					Return True
				End If
				If Not (Me.GetDescendant(GetType(Infragistics.Win.UltraWinSchedule.MonthViewSingle.MultiDayAppointmentUIElement), appointmentItem) Is Nothing) Then
					Return True
				End If
				Return False
			End If

			' Anything left at this point is a Note, as the first test returned False for all
			' other types.
			Dim noteItem As Note = TryCast(context, Note)
			If Not (Me.GetDescendant(GetType(Infragistics.Win.UltraWinSchedule.MonthViewSingle.NoteUIElement), noteItem) Is Nothing) Then
				Return True
			End If
			Return False
		End Function
#End Region 'ElementAlreadyExists


#Region "Owner (internal)"
		Friend ReadOnly Property Owner() As Owner
			Get
				' Nothing when the cell has no OwnerUIElement ancestor. That value is passed on to
				' appearance resolution.
				Dim ownerElement As Infragistics.Win.UltraWinSchedule.MonthViewSingle.OwnerUIElement = TryCast(Me.GetAncestor(GetType(Infragistics.Win.UltraWinSchedule.MonthViewSingle.OwnerUIElement)), Infragistics.Win.UltraWinSchedule.MonthViewSingle.OwnerUIElement)
				If ownerElement Is Nothing Then
					Return Nothing
				End If
				Return ownerElement.Owner
			End Get
		End Property
#End Region

	End Class
#End Region ' DayUIElement

End Namespace
