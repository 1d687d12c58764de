' Lays out and describes the parts of a single-month calendar view. MonthAreaUIElement stacks one
' WeekUIElement per visible week down its inner rectangle, then adds a NoteUIElement for each note
' that belongs there, and moves the notes to the end of its child list. Layout saves the old child
' collection so week, note and editor elements can be taken back with ExtractExistingElement
' instead of being rebuilt. MoreActivityIndicatorUIElement places an indicator image in the
' bottom-right corner of its day and raises the control's click event with that date. The two
' multi-day appointment elements cast their parent to MultiDayAppointmentUIElement: one shows the
' subject through an embeddable editor with optional image and symbol characters, and the other
' shows the start or end time as text or a clock image.
Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle
	Public Class MonthAreaUIElement
		Inherits UIElement

		Public Sub New(ByVal parent As Infragistics.Win.UIElement)
			MyBase.New(parent)
        End Sub

		Protected Overrides Sub DrawBackColor(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
			' Do nothing - overlapping elements will set backcolors.
		End Sub

		''' <summary>
		''' The old children are kept in oldElements so that the Add methods can pull reusable
		''' elements out of it. The early return happens only when Control is Nothing, and it leaves
		''' the current children untouched.
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			If Me.UltraMonthViewSingle() Is Nothing Then Return
			Dim oldElements As UIElementsCollection = childElementsCollection ' Save the current collection
			If childElementsCollection IsNot Nothing Then childElementsCollection = Nothing	' Reset collection with out disposing

			' First add all the WeekUIElement's based on the number of
			' visible week in the calendar
			Me.AddWeekUIElements(oldElements)
			Me.AddNoteUIElements(oldElements)

			' Now re-arrange the ElementCollection so the NoteUIElements appear last, so they are clicked
			' before the days clicked.
			Dim notes As UIElementsCollection = New UIElementsCollection(10)

			' Add the note elements to the notes collection
			Dim element As UIElement
			' First pass: collects every note, wherever it sits among the week elements.
			For Each element In Me.ChildElements
				If TypeOf element Is NoteUIElement Then
					notes.Add(element)
				End If
			Next

			' Now remove the notes form the ChildElements and add them after the AddWeekUIElements call
			Dim i As Integer = 0
			' The index moves forward only when nothing is removed, so notes that sit next to each
			' other are not skipped. Example: [W, N, N, W] with i=0 keeps W (i=1), removes N
			' giving [W, N, W], removes N again at i=1 giving [W, W], then keeps W and ends.
			While i < Me.ChildElements.Count
				If TypeOf Me.ChildElements(i) Is NoteUIElement Then
					Me.ChildElements.RemoveAt(i)
				Else
					i += 1
				End If
			End While

			For Each element In notes
				Me.ChildElements.Add(element)
			Next

		End Sub

		''' <summary>
		''' Rows fill the inner rectangle from top to bottom. Each row is the full width, and every
		''' row except the last has the same height.
		''' </summary>
		Private Sub AddWeekUIElements(ByVal oldElements As UIElementsCollection)
			' Calculate the number of visible weeks
			Dim numberOfWeeks As Integer = Me.GetNumberOfVisibleWeeks()

			' Get out if there are no weeks
			If numberOfWeeks < 1 Then Return

			' Get the total rect for all weeks
			Dim rowsRect As Rectangle = Me.RectInsideBorders
			Dim rowWidth As Integer = rowsRect.Width
			' Multiplying by 10 and dividing by 10 again gives the same floored result as Height \
			' numberOfWeeks. Example: height 100 with 6 weeks gives 1000 \ 6 = 166, then 16. The
			' last row then gets 100 - 16 * 5 = 20, so the rows add up to exactly 100.
			Dim rowHeight As Integer = rowsRect.Height * 10 \ numberOfWeeks
            rowHeight = rowHeight \ 10
			Dim top As Integer = rowsRect.Top

			' We need to track the first visible day to know which week
			' is which
			Dim firstVisibleDay As DateTime = Me.UltraMonthViewSingle().GetFirstVisibleDayAsDateTime()

			' Add the WeekUIElement for each week
			Dim i As Integer
			For i = 0 To numberOfWeeks - 1

				' Account for rounding errors on the last week by adjusting its height
                If i = numberOfWeeks - 1 Then
                    rowHeight = rowsRect.Height - rowHeight * (numberOfWeeks - 1)
                End If

				Dim rowRect As New Rectangle(rowsRect.Left, top, rowWidth, rowHeight)
				Me.CreateWeekUIElement(oldElements, rowRect, i, firstVisibleDay)
				top += rowHeight
				' Row i therefore starts 7 * i days after the first visible day.
				firstVisibleDay = firstVisibleDay.AddDays(7)
			Next

		End Sub

		''' <summary>
		''' Takes any existing WeekUIElement left in oldElements. If there is none, a new one is
		''' constructed; otherwise the reused one is re-initialised with its row position and start
		''' date. The rectangle is set on both paths.
		''' </summary>
		Private Sub CreateWeekUIElement(ByVal oldElements As UIElementsCollection, ByVal rect As Rectangle, ByVal visiblePosition As Integer, ByVal firstVisibleDay As DateTime)
			' Try to reuse from collection
			Dim rowUIElement As WeekUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(WeekUIElement), True), WeekUIElement)

			If rowUIElement Is Nothing Then
				' No current element - create a new one
				rowUIElement = New WeekUIElement(Me, visiblePosition, firstVisibleDay)
			Else
				' Initialize reused element
				rowUIElement.InitElement(visiblePosition, firstVisibleDay)
			End If
			rowUIElement.Rect = rect
			Me.ChildElements.Add(rowUIElement)

		End Sub

		Private Function GetNumberOfVisibleWeeks() As Integer
			Dim monthView As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)
            Return monthView.VisibleWeeks
		End Function

		Private Function GetNumberOfVisibleHeaders() As Integer
			Dim monthView As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)
			Return monthView.GetNumberOfVisibleHeaders()
		End Function

		Private Function UltraMonthViewSingle() As UltraMonthViewSingle
			Return CType(Me.Control, UltraMonthViewSingle)
		End Function

		''' <summary>
		''' The TryCast means a control that is not an UltraMonthViewSingleBase gets no note
		''' elements at all.
		''' </summary>
		Private Sub AddNoteUIElements(ByVal oldElements As UIElementsCollection)
			Dim monthViewBase As UltraMonthViewSingleBase = TryCast(Me.Control, UltraMonthViewSingleBase)

			If monthViewBase Is Nothing Then
				Return
			End If

			' Read once before the loop. It is Nothing when no OwnerUIElement encloses this area.
			Dim currentOwner As Owner = Me.Owner
			Dim n As Integer
			For n = 0 To monthViewBase.CalendarInfo.Notes.Count - 1

				Dim currentNote As Note = monthViewBase.CalendarInfo.Notes(n)

				' With Separate owner display, a note is kept only when its Owner is the same
				' object as this area's owner. Other display styles show every note.
				If monthViewBase.OwnerDisplayStyle = OwnerDisplayStyle.Separate AndAlso currentNote.Owner IsNot currentOwner Then
					Continue For
				End If

				' Notes whose date gives no Day from GetDay are skipped.
				Dim noteDay As Day = monthViewBase.CalendarInfo.GetDay(currentNote.Date, False)
				If noteDay IsNot Nothing Then
					' A reusable NoteUIElement is looked up with the note as its context, so an
					' element goes back to the same note it showed before.
					Dim noteElement As NoteUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(NoteUIElement), True, currentNote), NoteUIElement)

					If noteElement Is Nothing Then
						noteElement = New NoteUIElement(Me, currentNote)
					End If

					' Notes are added with an empty rectangle; nothing in this method gives them a
					' size.
					noteElement.Rect = Rectangle.Empty
					ChildElements.Add(noteElement)
				End If
			Next n
		End Sub

		''' <summary>
		''' Walks up to the nearest OwnerUIElement ancestor and returns its Owner, or Nothing if
		''' there is no such ancestor.
		''' </summary>
		Friend ReadOnly Property Owner() As Owner
			Get
				Dim ownerElement As OwnerUIElement = TryCast(Me.GetAncestor(GetType(OwnerUIElement)), OwnerUIElement)
				If ownerElement Is Nothing Then
					Return Nothing
				End If

				Return ownerElement.Owner
			End Get
		End Property

		Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
			Get
				Return True
			End Get
		End Property

        ''' <summary>
        ''' Built lazily on first access and returned from then on.
        ''' </summary>
        Private accessibilityObject As AccessibleObject = Nothing

        Public Overrides ReadOnly Property AccessibilityInstance() As System.Windows.Forms.AccessibleObject

            Get
                If Me.accessibilityObject Is Nothing Then
                    ' The control's own factory is preferred. The nested MonthAreaAccessibleObject
                    ' is used only when the control is not an UltraMonthViewSingle.
                    Dim monthViewSingle As UltraMonthViewSingle = TryCast(Me.Control, UltraMonthViewSingle)
                    If Nothing IsNot monthViewSingle Then
                        Me.accessibilityObject = monthViewSingle.CreateAccessibilityInstance(Me)
                    Else
                        Me.accessibilityObject = (New MonthAreaAccessibleObject(Me)).AccessibleObject
                    End If
                End If
                Return Me.accessibilityObject
            End Get
        End Property

        Public Class MonthAreaAccessibleObject
            Inherits UIElementAccessibleObject

            Public Sub New(ByVal monthAreaUIElement As MonthAreaUIElement)
                ' In VB, MyBase.New must be the first statement, so the null check can only run
                ' after the base constructor has already received the element.
                MyBase.New(monthAreaUIElement, AccessibleRole.Grouping, "Month Area")

                If Nothing Is monthAreaUIElement Then
                    Throw New ArgumentNullException("monthAreaUIElement")
                End If

                Me.monthAreaElement = monthAreaUIElement
            End Sub

            ''' <summary>
            ''' Indexes ChildElements directly. An index past the end fails in the collection rather
            ''' than returning Nothing.
            ''' </summary>
            Public Overrides Function GetChild(ByVal index As Integer) As System.Windows.Forms.AccessibleObject
                Return Me.monthAreaElement.ChildElements(index).AccessibilityInstance
            End Function

            ''' <summary>
            ''' The count is VisibleWeeks, not ChildElements.Count. Because layout puts the notes
            ''' after the weeks, indexes 0 to VisibleWeeks - 1 reach only week elements.
            ''' </summary>
            Public Overrides Function GetChildCount() As Integer
                Dim monthView As UltraMonthViewSingle = TryCast(Me.monthAreaElement.Control, UltraMonthViewSingle)
                If Nothing Is monthView Then
                    Return 0
                Else
                    Return monthView.VisibleWeeks
                End If
            End Function

            ''' <summary>
            ''' Focus is handed to the DayUIElement of the active day, found as a descendant keyed
            ''' by that Day. It is Nothing when the control has the wrong type or the active day is
            ''' not shown here.
            ''' </summary>
            Public Overrides Function GetFocused() As System.Windows.Forms.AccessibleObject
                Dim monthView As UltraMonthViewSingle = TryCast(Me.monthAreaElement.Control, UltraMonthViewSingle)
                If Nothing Is monthView Then
                    Return Nothing
                End If

                Dim activeDay As Day = monthView.CalendarInfo.ActiveDay

                Dim activeDayUIElement As DayUIElement = TryCast(Me.monthAreaElement.GetDescendant(GetType(DayUIElement), activeDay), DayUIElement)
                If Nothing IsNot activeDayUIElement Then
                    Return activeDayUIElement.AccessibilityInstance.GetFocused()
                End If

                Return Nothing
            End Function

            ''' <summary>
            ''' Same lookup as GetFocused, but it hands off to the day's selected child.
            ''' </summary>
            Public Overrides Function GetSelected() As System.Windows.Forms.AccessibleObject
                Dim monthView As UltraMonthViewSingle = TryCast(Me.monthAreaElement.Control, UltraMonthViewSingle)
                If Nothing Is monthView Then
                    Return Nothing
                End If

                Dim activeDay As Day = monthView.CalendarInfo.ActiveDay

                Dim activeDayUIElement As DayUIElement = TryCast(Me.monthAreaElement.GetDescendant(GetType(DayUIElement), activeDay), DayUIElement)
                If Nothing IsNot activeDayUIElement Then
                    Return activeDayUIElement.AccessibilityInstance.GetSelected()
                End If

                Return Nothing
            End Function

            ''' <summary>
            ''' Up and Previous go to the owner header's drop-down button inside the enclosing
            ''' OwnerUIElement. Next goes to the control's activities accessible object. When
            ''' neither target exists, and for every other direction, MyBase.Navigate decides.
            ''' </summary>
            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As System.Windows.Forms.AccessibleObject
                Select Case navdir
                    Case AccessibleNavigation.Up, AccessibleNavigation.Previous
                        Dim ownerElement As UIElement = Me.monthAreaElement.GetAncestor(GetType(OwnerUIElement))

                        If Nothing IsNot ownerElement Then
                            Dim ownerHeadderDropDownButtonUIElement As UIElement = ownerElement.GetDescendant(GetType(OwnerHeaderDropDownButtonUIElement))

                            If Nothing IsNot ownerHeadderDropDownButtonUIElement Then
                                Return ownerHeadderDropDownButtonUIElement.AccessibilityInstance
                            End If
                        End If

                    Case AccessibleNavigation.Next
                        Dim monthView As UltraMonthViewSingle = TryCast(Me.monthAreaElement.Control, UltraMonthViewSingle)
                        If Nothing IsNot monthView Then
                            Return monthView.ActivitiesAccessibleObject
                        End If
                End Select

                Return MyBase.Navigate(navdir)
            End Function

            ''' <summary>
            ''' Because of the ElseIf, a control that is both disabled and hidden reports only
            ''' Unavailable. Offscreen is added separately whenever the bounds are empty.
            ''' </summary>
            Public Overrides ReadOnly Property [State]() As System.Windows.Forms.AccessibleStates
                Get
                    Dim states As AccessibleStates = AccessibleStates.None

                    Dim ultraCalendarInfoViewBase As UltraMonthViewSingleBase = TryCast(Me.monthAreaElement.Control, UltraMonthViewSingleBase)
                    If Nothing Is ultraCalendarInfoViewBase Then
                        Return states
                    End If

                    If Not ultraCalendarInfoViewBase.Enabled Then
                        states = states Or AccessibleStates.Unavailable
                    ElseIf Not ultraCalendarInfoViewBase.Visible Then
                        states = states Or AccessibleStates.Invisible
                    End If

                    If Me.Bounds.IsEmpty Then
                        states = states Or AccessibleStates.Offscreen
                    End If

                    Return states
                End Get
            End Property

            Private monthAreaElement As MonthAreaUIElement
        End Class

    End Class

    Public Class MoreActivityIndicatorUIElement
		Inherits UIElement

		Public Sub New(ByVal parent As Infragistics.Win.UIElement, ByVal [date] As DateTime)
            MyBase.New(parent)
            Me.date_ = [date]
		End Sub

		''' <summary>
		''' Reports no selectable item for this element.
		''' </summary>
		Public Overrides ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
			Get
				Return Nothing
			End Get
		End Property

		''' <summary>
		''' The control's event is raised with this element's date before the base click handling
		''' runs.
		''' </summary>
		Protected Overrides Sub OnClick()
			Dim monthViewBase As UltraMonthViewSingleBase = CType(Me.Control, UltraMonthViewSingleBase)
			Dim e As New MoreActivityIndicatorClickedEventArgs(monthViewBase, Me.Date)

			monthViewBase.OnMoreActivityIndicatorClicked(e)
			MyBase.OnClick()
		End Sub

		''' <summary>
		''' Children are cleared and a new image element is created on every layout pass, with no
		''' reuse. This element also resets its own Rect here. Example: a 9x9 image in a day whose
		''' inner rectangle ends at right 200 and bottom 120 gives (191, 111, 9, 9).
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			' Reset collection without disposing
			If Me.childElementsCollection IsNot Nothing Then
				Me.childElementsCollection.Clear()
			End If

			' Add the image
			Dim indicatorImage As Image = MoreActivityIndicator.GetMoreActivityIndicator(True)
			Dim imageElement As ImageUIElement = New ImageUIElement(Me, indicatorImage)

			' Place this element in the bottom right corner of the DayUIElement
			Dim thisRect As Rectangle = New Rectangle( _
					Me.GetDayUIElementRectInsideBorders.Right - indicatorImage.Width, _
					Me.GetDayUIElementRectInsideBorders.Bottom - indicatorImage.Height, _
					indicatorImage.Width, indicatorImage.Height)
			Me.Rect = thisRect

			' Set the image element rect so it covers our element
			imageElement.Rect = Me.RectInsideBorders

			Me.ChildElements.Add(imageElement)
		End Sub

		Public ReadOnly Property [Date]() As DateTime
			Get
				Return Me.date_
			End Get
		End Property

		''' <summary>
		''' Finds the DayUIElement for this date through the month view or the week view. If none is
		''' found, it returns an empty rectangle, which would put the indicator at (-width,
		''' -height).
		''' </summary>
		Private Function GetDayUIElementRectInsideBorders() As Rectangle

            Dim dayElement As UIElement = Nothing
			If TypeOf Me.Control Is UltraMonthViewSingle Then
				Dim monthView As UltraMonthViewSingle = TryCast(Me.Control, UltraMonthViewSingle)
				dayElement = monthView.FindDayUIElement(Me.Date)
			Else
				Dim weekView As UltraWeekView = TryCast(Me.Control, UltraWeekView)
				dayElement = weekView.FindDayUIElement(Me.Date)
			End If

			If dayElement IsNot Nothing Then
				Return dayElement.RectInsideBorders
			End If

			Return New Rectangle
		End Function

        Private date_ As DateTime
    End Class

    Public Class MultiDayAppointmentSubjectUIElement
		Inherits UIElement

		Public Sub New(ByVal parent As Infragistics.Win.UIElement)
			MyBase.New(parent)
		End Sub

		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
			' Do nothing - overlapping elements will set backcolors.
		End Sub

		Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
			Get
				Return UIElementBorderStyle.None
			End Get
		End Property

		Protected Overrides ReadOnly Property ClipChildren() As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' The current children are kept as oldElements so the embeddable editor element can be
		''' reused. Clearing the field makes the next ChildElements access start an empty
		''' collection.
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			Dim oldElements As UIElementsCollection = Me.ChildElements
			If Me.childElementsCollection IsNot Nothing Then
				Me.childElementsCollection = Nothing
			End If
			AddChildUIElements(oldElements)
		End Sub

		Private Sub AddChildUIElements(ByVal oldElements As UIElementsCollection)
			Dim monthViewBase As UltraMonthViewSingleBase = CType(Me.Control, UltraMonthViewSingleBase)
			Dim multiDayElement As MultiDayAppointmentUIElement = CType(Me.Parent, MultiDayAppointmentUIElement)
			Dim locationIfAny As String = ""

			Dim appt As Appointment = multiDayElement.Appointment
			If appt.Location.Length > 0 Then
				locationIfAny = " (" & UltraScheduleControlBase.GetFirstLineOfString(appt.Location) & ")"
			End If

			Dim subject As String = UltraScheduleControlBase.GetFirstLineOfString(appt.Subject) & locationIfAny

			' Resolve the appointment appearance and determine the AppearanceData which
			' contains the appearance data we need
			Dim appointmentAppearance As New AppearanceData()
			Dim flags As AppearancePropFlags = 0

			' Resolves every render property, because image, alignment and font data are all read
			' below.
			flags = AppearancePropFlags.AllRender
			monthViewBase.ResolveAppointmentAppearance(multiDayElement.Appointment, appointmentAppearance, flags)

			Dim imageElement As ImageUIElement = Nothing
			' An image child is added only when the appearance sets an image and it is not
			' Nothing. Its placement is left to AlignImageUIElement.
			If appointmentAppearance.HasPropertyBeenSet(AppearancePropFlags.Image) Then
				Dim appointmentImage As Image = CType(appointmentAppearance.Image, Image)

				If appointmentImage IsNot Nothing Then
					imageElement = New ImageUIElement(Me, appointmentImage)

					ChildElements.Add(imageElement)
					monthViewBase.AlignImageUIElement(imageElement, monthViewBase.ConvertHAlignVAlignToContentAlignment(appointmentAppearance.ImageHAlign, appointmentAppearance.ImageVAlign))
				End If
			End If

			' Determine the font to use
			Dim drawFont As Font = monthViewBase.Font
			Dim clonedFont As Font = Nothing
			If appointmentAppearance.HasFontData Then
				clonedFont = appointmentAppearance.CreateFont(drawFont)

				If clonedFont IsNot Nothing Then
					drawFont = clonedFont
				End If
			End If

			Dim appt2 As Appointment = multiDayElement.Appointment
			Dim activity As IEditableActivity = appt2
			' The editor comes from the control's EditorInfoProvider. An existing element of that
			' editor's element type, keyed by this appointment, is looked up and passed to
			' GetEmbeddableElement to be reused.
			Dim editor As EmbeddableEditorBase = monthViewBase.EditorInfoProvider.GetEditor(activity)
			Dim element As EmbeddableUIElementBase = TryCast(UIElement.ExtractExistingElement(oldElements, editor.GetEmbeddableElementType(), True, appt2), EmbeddableUIElementBase)

			' Decides whether GetEmbeddableElement is asked to include edit elements for this
			' appointment.
			Dim isSelectedAppointment As Boolean = monthViewBase.ShouldIncludeEditElements(appt2)
			Dim appointmentElement As EmbeddableUIElementBase = monthViewBase.EditorInfoProvider.GetEditor(appt2).GetEmbeddableElement(Me, monthViewBase.EmbeddableEditorOwner, appt2, isSelectedAppointment, False, False, False, element)
			Dim rectInsideBorders As Rectangle = Me.RectInsideBorders

			' Centred text or no image means the editor fills the inner rectangle. Otherwise the
			' image width is taken from the side the image is on. Example: inner rectangle (10, 0,
			' 200, 20) with a 16-wide image gives (26, 0, 184, 20) for a left image and (10, 0,
			' 184, 20) for a right image. Any other ImageHAlign keeps the full width.
			If appointmentAppearance.TextHAlign = HAlign.Center Then
				appointmentElement.Rect = rectInsideBorders
			ElseIf imageElement Is Nothing Then
				appointmentElement.Rect = rectInsideBorders
			Else
				Dim left As Integer = rectInsideBorders.Left
				Dim top As Integer = rectInsideBorders.Top
				Dim width As Integer = rectInsideBorders.Width
				Dim height As Integer = rectInsideBorders.Height

				If appointmentAppearance.ImageHAlign = HAlign.Left Then
					left += imageElement.Rect.Width
					width -= imageElement.Rect.Width
				ElseIf appointmentAppearance.ImageHAlign = HAlign.Right Then
					width -= imageElement.Rect.Width
				End If

				appointmentElement.Rect = New Rectangle(left, top, width, height)
			End If

			ChildElements.Add(appointmentElement)

			' Add a SymbolCharactersUIElement if needed
			If monthViewBase.ShowSymbolCharacters Then
				Dim symbolElement As SymbolCharactersUIElement = New SymbolCharactersUIElement(Me, appt2)
				Dim symbolCharactersWidth As Size = symbolElement.GetSize()

				If Not symbolCharactersWidth.IsEmpty Then
					Dim appointmentElementLeft As Integer = appointmentElement.Rect.Left
					Dim calendarRect As New Rectangle(rectInsideBorders.Left, rectInsideBorders.Top + rectInsideBorders.Height \ 2 - symbolCharactersWidth.Height \ 2, symbolCharactersWidth.Width, symbolCharactersWidth.Height)
					symbolElement.Rect = calendarRect

					ChildElements.Add(symbolElement)
				End If

				appointmentElement.Rect = New Rectangle(appointmentElement.Rect.Left + symbolCharactersWidth.Width, appointmentElement.Rect.Top, appointmentElement.Rect.Width - symbolCharactersWidth.Width, appointmentElement.Rect.Height)
			End If

			If clonedFont IsNot Nothing Then
				clonedFont.Dispose()
			End If

		End Sub

		Private Function GetStartTimeAreaRect() As Rectangle
			Dim childElement As UIElement
			For Each childElement In Me.Parent.ChildElements
				If TypeOf childElement Is MultiDayAppointmentTimeUIElement Then
					Return childElement.Rect
				End If
			Next childElement

			Return New Rectangle(0, 0, 0, 0)
		End Function
	End Class

	Public Class MultiDayAppointmentTimeUIElement
		Inherits UIElement

		Public Sub New(ByVal parent As Infragistics.Win.UIElement)
			MyBase.New(parent)
		End Sub

		''' <summary>
		''' This constructor works out the final Rect from the parent MultiDayAppointmentUIElement,
		''' so the parent has to be of that type. The width is the measured text for the Regional,
		''' Time24Hour and UseSystemSetting styles, the clock size for Clock, and 0 for any other
		''' style. The height is whichever is larger of text height and clock size.
		''' </summary>
		Public Sub New(ByVal parent As Infragistics.Win.UIElement, ByVal isStartTime As Boolean)
			MyBase.New(parent)

			Me.isStartTime = isStartTime
			Dim monthViewBase As UltraMonthViewSingleBase = CType(Me.Control, UltraMonthViewSingleBase)
			Dim clockSize As Integer = monthViewBase.GetClockImageSizeConst()
			Dim appointmentPadding As Integer = monthViewBase.AppointmentPadding
			Dim multiDayElement As MultiDayAppointmentUIElement = CType(Me.Parent, MultiDayAppointmentUIElement)
			Dim timeWidth As Integer = 0
			Dim timeTextSize As New Size()
			Dim time As DateTime

			If monthViewBase.TimeDisplayStyle <> TimeDisplayStyleEnum.Clock Then

				If Me.isStartTime Then
					time = multiDayElement.Appointment.StartDateTime
				Else
					time = multiDayElement.Appointment.EndDateTime
				End If

				If monthViewBase.TimeDisplayStyle = TimeDisplayStyleEnum.Regional Then
					Dim timeString As String = monthViewBase.GetTimeWithAMPMDesignator(time, True)
					timeTextSize = monthViewBase.MeasureString(timeString, Me.Parent)
				ElseIf monthViewBase.TimeDisplayStyle = TimeDisplayStyleEnum.Time24Hour Then
					Dim timeString As String = time.ToString("HH:mm")
					timeTextSize = monthViewBase.MeasureString(timeString, Me.Parent)
				ElseIf monthViewBase.TimeDisplayStyle = TimeDisplayStyleEnum.UseSystemSetting Then
					Dim timeString As String = UltraScheduleControlBase.GetFormattedAppointmentTime(multiDayElement.Appointment, Not Me.isStartTime)
					timeTextSize = monthViewBase.MeasureString(timeString, Me.Parent)
				End If

				timeWidth = timeTextSize.Width
			Else
				timeWidth = clockSize
			End If

			Dim timeHeight As Integer = Math.Max(timeTextSize.Height, clockSize)
			Dim left As Integer = 0

			' A start time sits half the padding in from the parent's left edge. An end time ends
			' half the padding in from the right. Example: right 300, width 40 and padding 4 give
			' left 258.
			If Me.isStartTime Then
				left = multiDayElement.RectInsideBorders.Left + appointmentPadding \ 2
			Else
				left = multiDayElement.RectInsideBorders.Right - timeWidth - appointmentPadding \ 2
			End If

			' Despite its name, this is the element's height: the time height plus the full
			' padding.
			Dim top As Integer = timeHeight + appointmentPadding
			' The integer divisions run before CDbl, so Math.Ceiling changes nothing here.
			' Example: parent height 22 and clock 16 give parent top + 11 - 8 + 1, that is, top +
			' 4.
			Dim subjectTop As Integer = multiDayElement.RectInsideBorders.Top + CInt(Math.Ceiling(CDbl(multiDayElement.RectInsideBorders.Height \ 2)) - Math.Ceiling(CDbl(clockSize \ 2))) + 1
			Me.Rect = New Rectangle(left, subjectTop, timeWidth + appointmentPadding, top)

		End Sub

		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
			' Do nothing - overlapping elements will set backcolors.
		End Sub

		Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
			Get
				Return UIElementBorderStyle.None
			End Get
		End Property

		Protected Overrides ReadOnly Property ClipChildren() As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' Children are only cleared, not saved, because AddChildUIElements builds new ones each
		''' time.
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			If Me.childElementsCollection IsNot Nothing Then
				Me.childElementsCollection.Clear()
			End If

			AddChildUIElements()
		End Sub

		''' <summary>
		''' Only the Cursor property is resolved. An appearance cursor wins; otherwise SizeAll is
		''' shown.
		''' </summary>
		Public Overrides ReadOnly Property Cursor() As System.Windows.Forms.Cursor
			Get
				Dim monthViewBase As UltraMonthViewSingleBase = CType(Me.Control, UltraMonthViewSingleBase)
				Dim multiDayElement As MultiDayAppointmentUIElement = CType(Me.Parent, MultiDayAppointmentUIElement)

				' Resolve the appointment appearance and determine the AppearanceData which
				' contains the appearance data we need
				Dim appointmentAppearance As New AppearanceData()
				Dim flags As AppearancePropFlags = AppearancePropFlags.Cursor
				monthViewBase.ResolveAppointmentAppearance(multiDayElement.Appointment, appointmentAppearance, flags)

				If appointmentAppearance.Cursor <> Nothing Then
					Return appointmentAppearance.Cursor
				End If

				Return Cursors.SizeAll
			End Get
		End Property

		''' <summary>
		''' The time string is chosen the same way the constructor measured it, so the text matches
		''' the width already given to Rect. An unrecognised style shows an empty string.
		''' </summary>
		Private Sub AddChildUIElements()
			Dim monthViewBase As UltraMonthViewSingleBase = CType(Me.Control, UltraMonthViewSingleBase)
			Dim multiDayElement As MultiDayAppointmentUIElement = CType(Me.Parent, MultiDayAppointmentUIElement)
			Dim appointmentPadding As Integer = monthViewBase.AppointmentPadding
			Dim time As DateTime

			If monthViewBase.TimeDisplayStyle <> TimeDisplayStyleEnum.Clock Then
				If Me.isStartTime Then
					time = multiDayElement.Appointment.StartDateTime
				Else
					time = multiDayElement.Appointment.EndDateTime
				End If

				Dim timeString As String = ""

				If monthViewBase.TimeDisplayStyle = TimeDisplayStyleEnum.Regional Then
					timeString = monthViewBase.GetTimeWithAMPMDesignator(time, True)
				ElseIf monthViewBase.TimeDisplayStyle = TimeDisplayStyleEnum.Time24Hour Then
					timeString = time.ToString("HH:mm")
				ElseIf monthViewBase.TimeDisplayStyle = TimeDisplayStyleEnum.UseSystemSetting Then
					timeString = UltraScheduleControlBase.GetFormattedAppointmentTime(multiDayElement.Appointment, Not Me.isStartTime)
				End If

				Dim textElement As TextUIElement = New TextUIElement(Me, timeString)
				ChildElements.Add(textElement)
				Dim stringSize As Size = monthViewBase.MeasureString(timeString, Me.Parent)
				textElement.Rect = Me.RectInsideBorders
			Else
				Dim clockWidth As Integer = monthViewBase.GetClockImageSizeConst()
				Dim multiDayElement2 As MultiDayAppointmentUIElement = CType(Me.Parent, MultiDayAppointmentUIElement)
				Dim timeAppointment As Appointment = multiDayElement2.Appointment
				Dim appointmentAppearance As New AppearanceData()
				Dim flags As AppearancePropFlags = AppearancePropFlags.AllRender
				monthViewBase.ResolveAppointmentAppearance(timeAppointment, appointmentAppearance, flags)

				Dim timeDT As DateTime

				If Me.isStartTime Then
					timeDT = timeAppointment.StartDateTime
				Else
					timeDT = timeAppointment.EndDateTime
				End If

				' The clock image is drawn from the start or end time and the fully resolved
				' appointment appearance, and it fills the inner rectangle.
				Dim clockImage As Image = Clock.GetClockImage(timeDT, appointmentAppearance)
				Dim clockElement As New ImageUIElement(Me, clockImage)
				ChildElements.Add(clockElement)
				clockElement.Rect = Me.RectInsideBorders
			End If
		End Sub

		''' <summary>
		''' Defaults to True. The single-argument constructor leaves it True and does not compute a
		''' Rect.
		''' </summary>
		Private isStartTime As Boolean = True
	End Class

End Namespace
