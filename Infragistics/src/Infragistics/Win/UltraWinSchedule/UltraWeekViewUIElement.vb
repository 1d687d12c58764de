#Region "Using directives..."

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinScrollBar
Imports Infragistics.Win.UltraWinSchedule.MonthViewSingle

#End Region

Namespace Infragistics.Win.UltraWinSchedule

	''' <summary>
	''' Root element of UltraWeekView. It holds either the week area or the owner area, plus a
	''' vertical scrollbar docked at the right edge.
	''' </summary>
	Public Class UltraWeekViewUIElement
		Inherits ControlUIElementBase


		Public Sub New(ByVal ultraWeekView As UltraWeekView)
			MyBase.New(ultraWeekView, ultraWeekView)
		End Sub


		''' <summary>
		''' Indicates whether to support vertical mouse panning.
		''' </summary>
		Protected Overrides ReadOnly Property SupportsVerticalMousePanning() As Boolean
			Get
				' JDN 4/28/05 Added SupportsVerticalMousePanning
				Return True
			End Get

		End Property
		''' <summary>
		''' Invoked on a mouse wheel event.
		''' </summary>
		''' <param name="delta">The mouse delta.</param>
		Protected Overrides Sub OnMousePanVertical(ByVal delta As Integer)

			' A zero delta would scroll nothing, so the call is skipped.
			If delta = 0 Then
				Return
			End If

			Dim monthView As UltraMonthViewSingleBase = TryCast(Me.Control, UltraMonthViewSingleBase)
			' Only the sign of the delta is used: a negative value scrolls up. Every event moves
			' by ScrollChangeSmall, however large the delta. SmallDecrement is passed for both
			' directions, and the direction comes only from up.
			Dim up As Boolean = delta < 0

			' SSP 10/19/05 BR07284
			monthView.ScrollControl(monthView.ScrollChangeSmall, up, System.Windows.Forms.ScrollEventType.SmallDecrement, True)

		End Sub


		''' <summary>
		''' Gets the border style to be rendered around this element.
		''' </summary>
		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				Dim weekView As UltraWeekView = DirectCast(Me.Control, UltraWeekView)
				Return weekView.GetResolvedBorderStyle()
			End Get
		End Property

		' SSP 7/8/04 UWCCal V4 - UltraWinCalendar
		' The embeddable elements control needs to get the entire state of the 
		' CalendarBase (from the Week or Month or any calendar view control). 
		' Basically the embeddable UI element needs to know what pivot item (day,
		' week or month) is currently active. Calendar base is holding the pivot
		' item. The desktop alert that shows up on the screen when the user moves
		' the cursor over the days with notes needs to display the appropriate 
		' day-timeslot.
		'
		''' <summary>
		''' The current state in effect. The state is a bitwise flags valued enum.
		''' </summary>
		Protected Overrides ReadOnly Property CurrentState() As Long
			Get
				Dim weekView As UltraWeekView = DirectCast(Me.Control, UltraWeekView)
				Return CInt(weekView.CurrentState)
			End Get
		End Property


		Protected Overrides ReadOnly Property KeyActionMappings() As KeyActionMappingsBase
			Get
				Dim weekView As UltraWeekView = DirectCast(Me.Control, UltraWeekView)
				Return weekView.KeyActionMappings
			End Get
		End Property

		Protected Overrides Function PerformKeyAction(ByVal actionCode As [Enum], ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
			Dim weekView As UltraWeekView = DirectCast(Me.Control, UltraWeekView)
			' Returns True whatever the control does with the action.
			weekView.PerformKeyAction(actionCode, shiftKeyDown, ctlKeyDown)

			Return True
		End Function

		''' <summary>
		''' Indicates the current sides of a UI element that have borders. Applicable only if BorderStyle is not set to None.
		''' </summary>
		Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
			Get
				' SSP 10/23/03 - UWC29 FR12573 - Dashed Border Line Style Option
				Return Border3DSide.All
			End Get

		End Property

		''' <summary>
		''' Used as initial capacity for the child elements array. Overriden to return 10.
		''' </summary>
		Protected Overrides ReadOnly Property ChildElementArrayCapacity() As Integer
			Get
				Return 10
			End Get
		End Property


		''' <summary>
		''' Initializes the child elements collection.
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			Dim weekView As UltraWeekView = DirectCast(Me.Control, UltraWeekView)
			' The old children are kept so the area and scrollbar elements can be reused. Nulling
			' the collection makes ChildElements start empty.
			Dim oldElements As UIElementsCollection = Me.ChildElements

			' Clear the old elements collection.
			'
			Me.childElementsCollection = Nothing


			' Create the scrollbar
			Dim scrollBarRect As New Rectangle
			' The scrollbar rectangle must exist before the area rectangle, because the area's
			' width subtracts it. When the scrollbar is hidden it stays empty with width 0, and
			' the area gets the full width.
			If weekView.ScrollbarVisible Then
				scrollBarRect = Me.ConfigureScrollbar()
			End If
			' SSP 10/22/03 UWC29 FR12576 Day Specific Appointment Grouping
			' Create OwnerAreaUIElement if appointment groupings are in effect. Other wise
			' create WeekAreaUIElement.
			'
			Dim isAppointmentGroupingInEffect As Boolean = weekView.IsAppointmentGroupingInEffect AndAlso weekView.CalendarInfo.VisibleOwners.Count > 0

			' Compute the rectangle to be used for week or owner area ui elements.
			'
			Dim insideRcBorders As Rectangle = Me.RectInsideBorders
			' Example: inside borders 500 wide with a 17-pixel scrollbar gives an area 483 wide.
			' The height is always the full inside height.
			Dim rcElements As Rectangle = New Rectangle(insideRcBorders.Left, insideRcBorders.Top, insideRcBorders.Width - scrollBarRect.Width, insideRcBorders.Height)


			' Owner grouping is used only when grouping is on and at least one owner is visible.
			' With no visible owners the plain week area is built.
			If isAppointmentGroupingInEffect Then
				Dim ownerAreaElem As Infragistics.Win.UltraWinSchedule.MonthViewSingle.OwnerAreaUIElement = Me.GetOwnerAreaUIElement(oldElements)
				ownerAreaElem.Rect = rcElements

				Me.ChildElements.Add(ownerAreaElem)
			Else
				Me.CreateWeekAreaUIElement(oldElements, rcElements)
			End If

			If weekView.ScrollbarVisible Then
				If weekView.ShouldDisplayHorizontalScrollBar Then
					' Shortened after the area rectangle is fixed, so only the vertical scrollbar
					' makes room for the horizontal one. The area keeps its full height.
					scrollBarRect.Height -= SystemInformation.HorizontalScrollBarHeight
					weekView.VerifyHorizontalScrollBar()
				End If
				Me.CreateScrollbarUIElement(oldElements, scrollBarRect)
			End If
		End Sub


		''' <summary>
		''' Resolved on every read, not cached, so a change to the control appearance takes effect
		''' at once.
		''' </summary>
		Public Overrides ReadOnly Property Cursor() As System.Windows.Forms.Cursor
			Get
				' SSP 5/24/02
				' Because of the split windows and also because the appearance could
				' change based on which element the mouse is over, resolve the cursor
				' every time.
				Dim monthView As UltraMonthViewSingleBase = DirectCast(Me.Control, UltraMonthViewSingleBase)

				Dim appearance As New AppearanceData
				Dim requestedProps As AppearancePropFlags = AppearancePropFlags.Cursor
				monthView.ResolveControlAppearance(appearance, requestedProps)

				If appearance.Cursor IsNot Nothing Then
					Return appearance.Cursor
				End If

				Return Cursors.Default
			End Get
		End Property

		Protected Overrides ReadOnly Property ClipChildren() As Boolean
			Get
				Return True
			End Get
		End Property 'ClipChildren

		' MRS 11/13/2006 - BR16881
		' Added these overrides to support Printing
		Public Overrides ReadOnly Property IsPrint() As Boolean
			Get
				Return DirectCast(Me.Control, UltraScheduleControlBase).IsPrint
			End Get
		End Property

		''' <summary>
		''' Without a PrintDocument the base color mode is used.
		''' </summary>
		Public Overrides ReadOnly Property PrintColorMode() As ColorRenderMode
			Get
				If DirectCast(Me.Control, UltraScheduleControlBase).PrintDocument IsNot Nothing Then
					Return DirectCast(Me.Control, UltraScheduleControlBase).PrintDocument.PrintColorStyle
				End If
				Return MyBase.PrintColorMode
			End Get
		End Property


#Region "Private Methods"

		Private Function ConfigureScrollbar() As Rectangle
			Dim weekView As UltraWeekView = DirectCast(Me.Control, UltraWeekView)
			Dim insideRcBorders As Rectangle = Me.RectInsideBorders
			Dim left As New Integer, top As New Integer

			' Compute the left coordinate.
			'
			left = insideRcBorders.Left + (insideRcBorders.Width - weekView.GetScrollbarWidth())

			' Compute the top coordinate.
			'
			top = insideRcBorders.Top

			' Flush against the right inner edge. Example: Left 2, Width 500, scrollbar width 17
			' gives left 485.
			Return New Rectangle(left, top, weekView.GetScrollbarWidth(), insideRcBorders.Height)
		End Function

		''' <summary>
		''' An existing week area is reused. ReInitializeElement sets the week and rect and resets
		''' the cached layout counts. A new element gets both through its constructor and Rect.
		''' </summary>
		Private Function CreateWeekAreaUIElement(ByVal oldElements As UIElementsCollection, ByVal rect As Rectangle) As Infragistics.Win.UltraWinSchedule.WeekView.WeekAreaUIElement
			Dim weekView As UltraWeekView = DirectCast(Me.Control, UltraWeekView)
			Dim elem As Infragistics.Win.UltraWinSchedule.WeekView.WeekAreaUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(Infragistics.Win.UltraWinSchedule.WeekView.WeekAreaUIElement), True), Infragistics.Win.UltraWinSchedule.WeekView.WeekAreaUIElement)
			Dim week As Week = weekView.VisibleWeek


			If elem Is Nothing Then
				elem = New Infragistics.Win.UltraWinSchedule.WeekView.WeekAreaUIElement(Me, week)
				elem.Rect = rect
			Else
				elem.ReInitializeElement(week, rect)
			End If

			Me.ChildElements.Add(elem)

			Return elem
		End Function


		''' <summary>
		''' The element is always bound to the control's vScrollBar. Rect is set whether the element
		''' is new or reused.
		''' </summary>
		Private Sub CreateScrollbarUIElement(ByVal oldElements As UIElementsCollection, ByVal rect As Rectangle)
			Dim scrollBarElem As ScrollBarUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(ScrollBarUIElement), True), ScrollBarUIElement)

			If scrollBarElem Is Nothing Then
				scrollBarElem = New ScrollBarUIElement(Me, DirectCast(Me.Control, UltraWeekView).vScrollBar)
			End If

			scrollBarElem.Rect = rect
			Me.ChildElements.Add(scrollBarElem)
		End Sub


		''' <summary>
		''' Returns the element without a rectangle; the caller must set Rect.
		''' </summary>
		Private Function GetOwnerAreaUIElement(ByVal oldElements As UIElementsCollection) As Infragistics.Win.UltraWinSchedule.MonthViewSingle.OwnerAreaUIElement
			' Try to extract the old element.
			Dim elem As Infragistics.Win.UltraWinSchedule.MonthViewSingle.OwnerAreaUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(Infragistics.Win.UltraWinSchedule.MonthViewSingle.OwnerAreaUIElement), True), Infragistics.Win.UltraWinSchedule.MonthViewSingle.OwnerAreaUIElement)

			If elem Is Nothing Then
				elem = New MonthViewSingle.OwnerAreaUIElement(Me)
			End If

			Return elem
		End Function

#End Region

		''' <summary>
		''' Initializes appearance for the element.
		''' </summary>
		''' <param name="appearance">Structure that needs to be initialized.</param>
		''' <param name="requestedProps">Enumeration indicating the structure elements to be initialized.</param>
		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Dim weekView As UltraWeekView = DirectCast(Me.Control, UltraWeekView)
			weekView.ResolveControlAppearance(appearance, requestedProps)
		End Sub

	End Class

End Namespace
