#Region "Imports"

Imports System
Imports System.Drawing
Imports System.Windows.Forms

#End Region

Namespace Infragistics.Win.UltraWinSchedule

#Region "UltraMonthViewSingleUIElement Class"

	''' <summary>
	''' The UIElement for UltraMonthViewSingle.
	''' </summary>
	Public Class UltraMonthViewSingleUIElement
		Inherits ControlUIElementBase

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="UltraMonthViewSingleUIElement"/> class.
        ''' </summary>
        ''' <param name="ultraMonthViewSingle">An <see cref="UltraMonthViewSingle"/> from which elements will be created.</param>
		Public Sub New(ByVal ultraMonthViewSingle As UltraMonthViewSingle)

			' The control is passed for both base constructor arguments.
			MyBase.New(ultraMonthViewSingle, ultraMonthViewSingle)

		End Sub

#End Region  'Constructor

#Region "Methods"

#Region "InitAppearance"

		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Dim umvs As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)
			umvs.ResolveControlAppearance(appearance, requestedProps)
		End Sub

#End Region  'InitAppearance

#Region "SupportsVerticalMousePanning"

        Protected Overrides ReadOnly Property SupportsVerticalMousePanning() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region  'SupportsVerticalMousePanning

#Region "OnMousePanVertical"

        ''' <summary>
        ''' Positive deltas scroll down and negative deltas scroll up; a zero delta returns without
        ''' scrolling.
        ''' </summary>
        Protected Overrides Sub OnMousePanVertical(ByVal delta As Integer)
            If 0 = delta Then Return

            Dim umvs As UltraMonthViewSingle = TryCast(Me.Control, UltraMonthViewSingle)
            Dim scrollUp As Boolean = 0 > delta
            Dim change As Integer = umvs.ScrollChangeSmall
            Dim scrollType As ScrollEventType = ScrollEventType.SmallIncrement

            If scrollUp Then
                scrollType = ScrollEventType.SmallDecrement
            Else
                scrollType = ScrollEventType.SmallIncrement
            End If

            ' Up to 200 in either direction scrolls one small step. Beyond that, the step scales
            ' with the delta, and integer division truncates it. For example, with
            ' ScrollChangeSmall 2 and delta -350, change = 2 * 350 \ 100 = 7.
            If System.Math.Abs(delta) > 200 Then
                change = umvs.ScrollChangeSmall * System.Math.Abs(delta) \ 100

                ' A scaled change equal to ScrollChangeLarge is reported as a large step, and one
                ' above it as ThumbTrack. Anything smaller keeps the small step type even though
                ' the amount grew.
                If change = umvs.ScrollChangeLarge Then
                    If scrollUp Then
                        scrollType = ScrollEventType.LargeDecrement
                    Else
                        scrollType = ScrollEventType.LargeIncrement
                    End If
                ElseIf change > umvs.ScrollChangeLarge Then
                    scrollType = ScrollEventType.ThumbTrack
                End If
            End If

            ' change is never negative; the direction travels separately in scrollUp.
            umvs.ScrollControl(change, scrollUp, scrollType, True)
        End Sub

#End Region  'OnMousePanVertical

#Region "PerformKeyAction"

        ''' <summary>
        ''' Returns True regardless of the action, so every mapped key counts as handled here.
        ''' </summary>
        Protected Overrides Function PerformKeyAction(ByVal actionCode As [Enum], ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
            Dim umvs As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)
            umvs.PerformKeyAction(actionCode, shiftKeyDown, ctlKeyDown)
            Return True
        End Function

#End Region  ' PerformKeyAction

#Region "PositionChildElements"

		Protected Overrides Sub PositionChildElements()
			' our re-positioning code often calls arrange multiple times
			' on the same UIE - so don't let them pick up old "dirty" elements
			'
			Dim oldChildElements As UIElementsCollection = Me.childElementsCollection
			' With the field cleared, ChildElements starts a new collection. Elements from the old
			' one are reused only when pulled out through ExtractExistingElement.
			Me.childElementsCollection = Nothing

			Dim insideRect As Rectangle = Me.RectInsideBorders
			Dim umvs As UltraMonthViewSingle = Me.UltraMonthViewSingle
			Dim dayOfWeekHeightHeight As Integer = 0
			' With no visible weeks or days, the element is left with no children at all.
			If umvs.VisibleWeeks < 1 OrElse umvs.GetNumberOfVisibleDays() = 0 Then
				Exit Sub
			End If

			' Grouping needs at least one visible owner. Under grouping, the day-of-week headers
			' and week numbers are left out here, so both offsets stay 0.
			Dim isGrouping As Boolean = umvs.IsAppointmentGroupingInEffect AndAlso umvs.CalendarInfo.VisibleOwners.Count > 0

			' add the day of week header area and confugure scrollbar first since they will be full width
			If Not isGrouping AndAlso umvs.DayOfWeekHeadersVisible Then
				' returns the rectangle for the day of week headers
				dayOfWeekHeightHeight = Me.AddDayOfWeekHeaderAreaUIElement(oldChildElements).Height
			End If

			' An empty rectangle keeps the scrollbar width at 0 in the date-area arithmetic when
			' no scrollbar is shown.
			Dim rectScrollbar As New Rectangle
			If umvs.ScrollbarVisible Then
				' returns the rectangle for the scrollbar
				rectScrollbar = Me.ConfigureScrollbar()
			End If

			' determine what will be left
			'
			' prewweek area first

			Dim rectDateArea As Rectangle

			Dim weekNumWidth As Integer = 0
			If Not isGrouping AndAlso umvs.WeekNumbersVisible Then
				' The week-number column runs from below the headers to the bottom of the inside
				' rect.
				Dim rectHeight As Integer = insideRect.Height

				' for the generic week number area, get its width
				weekNumWidth = umvs.GetPreWeekAreaWidth()

				' Calculate the rect for the generic preweek area
				Dim rectPreWeek As New Rectangle(insideRect.Left, insideRect.Top + dayOfWeekHeightHeight, weekNumWidth, rectHeight - dayOfWeekHeightHeight)

				Me.AddPreWeekAreaUIElement(oldChildElements, rectPreWeek)

			End If

			' Example: inside rect (0,0,500,400), header height 20, week-number width 30,
			' scrollbar width 17. The date area is then (30,20,453,380).
			rectDateArea = New Rectangle(insideRect.Left + weekNumWidth, insideRect.Top + dayOfWeekHeightHeight, insideRect.Width - rectScrollbar.Width - weekNumWidth, insideRect.Height - dayOfWeekHeightHeight)

			' With no visible owners and no grouping, no month area is added.
			If isGrouping Then
				' Monthview grouping support
				Dim ownerAreaElement As MonthViewSingle.OwnerAreaUIElement = Me.GetOwnerAreaUIElement(oldChildElements)
				ownerAreaElement.Rect = rectDateArea
				Me.ChildElements.Add(ownerAreaElement)
			ElseIf umvs.CalendarInfo.VisibleOwners.Count > 0 Then
				Me.CreateMonthAreaUIElement(oldChildElements, rectDateArea)
			End If

			' finally, add scrollbar if appropriate
			If umvs.ScrollbarVisible Then
				If umvs.ShouldDisplayHorizontalScrollBar Then
					' Shortening the vertical bar leaves room at the bottom for the horizontal
					' scrollbar.
					rectScrollbar.Height -= SystemInformation.HorizontalScrollBarHeight

					' Structural change. Validate horizontal scrollbar
					umvs.VerifyHorizontalScrollBar()
				End If


				rectDateArea = rectScrollbar
				Me.CreateScrollbarUIElement(oldChildElements, rectDateArea)
			End If
		End Sub

#Region "ConfigureScrollbar"

		''' <summary>
		''' The scrollbar is right-aligned and spans the full inside height. Example: Left 2, Width
		''' 500, scrollbar 17 gives Left 485.
		''' </summary>
		Private Function ConfigureScrollbar() As Rectangle
			Dim umvs As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)
			Dim borderRect As Rectangle = Me.RectInsideBorders

			' Get the scrollbar width
			'
			Dim scrollbarLeft As Integer = borderRect.Left + (borderRect.Width - Me.UltraMonthViewSingle.GetScrollbarWidth())
			Dim scrollbarTop As Integer = borderRect.Top

			Return New Rectangle(scrollbarLeft, scrollbarTop, umvs.GetScrollbarWidth(), borderRect.Height)
		End Function

#End Region  'ConfigureScrollbar

#Region "AddDayOfWeekHeaderAreaUIElement"

		''' <summary>
		''' Only the Height of the returned rectangle is used by PositionChildElements.
		''' </summary>
		Private Function AddDayOfWeekHeaderAreaUIElement(ByVal oldElements As UIElementsCollection) As Rectangle
			Dim umvs As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)
			Dim rect As Rectangle = Me.UltraMonthViewSingle.GetGenericDayOfWeekHeaderRect()
			Dim dayOfWeekHeaderHeight As Integer = rect.Height

			' Calculate the width
			Dim rectInsideBordersWidth As Integer = Me.ControlElement.RectInsideBorders.Width
			If Me.UltraMonthViewSingle.ScrollbarVisible Then
				' The header stops short of the scrollbar column, matching the width left for the
				' date area.
				rectInsideBordersWidth -= Me.UltraMonthViewSingle.GetScrollbarWidth()
			End If
			Dim insideRect As Rectangle = Me.RectInsideBorders
			Dim rectDayOfWeekArea As New Rectangle(insideRect.Left, insideRect.Top, rectInsideBordersWidth, dayOfWeekHeaderHeight)

			' now reconfigure and reposition the Generic Month Day Of WeekHeader Area UIElement
			'
			Dim headerAreaElement As MonthViewSingle.DayOfWeekHeaderAreaUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(MonthViewSingle.DayOfWeekHeaderAreaUIElement), True), MonthViewSingle.DayOfWeekHeaderAreaUIElement)
			' An element from the previous layout is reused; a new one is made only when none was
			' found.
			If headerAreaElement Is Nothing Then
				headerAreaElement = New MonthViewSingle.DayOfWeekHeaderAreaUIElement(Me)
			End If

			headerAreaElement.Rect = rectDayOfWeekArea
			Me.ChildElements.Add(headerAreaElement)

			' Return the rectangle of the Generic Month Day Of WeekHeader Area 
			'
			Return rectDayOfWeekArea
		End Function

#End Region  ' AddDayOfWeekHeaderAreaUIElement

#Region "AddPreWeekAreaUIElement"
		Private Sub AddPreWeekAreaUIElement(ByVal oldElements As UIElementsCollection, ByVal rect As Rectangle)
			Dim preWeekElement As MonthViewSingle.PreWeekAreaUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(MonthViewSingle.PreWeekAreaUIElement), True), MonthViewSingle.PreWeekAreaUIElement)

			If preWeekElement Is Nothing Then
				preWeekElement = New MonthViewSingle.PreWeekAreaUIElement(Me)
			End If

			' Set the rect for the cell and add to the childUIElements
			'
			preWeekElement.Rect = rect
			Me.ChildElements.Add(preWeekElement)
		End Sub

#End Region  ' AddPreWeekAreaUIElement

#Region "CreateScrollbarUIElement"

		Private Sub CreateScrollbarUIElement(ByVal oldElements As UIElementsCollection, ByVal rect As Rectangle)
			Dim scrollBarElement As Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, _
				GetType(Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement), True), Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement)

			If scrollBarElement Is Nothing Then
				' A new element is bound to the control's vertical scrollbar.
				scrollBarElement = New Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement(Me, Me.UltraMonthViewSingle.vScrollBar)
			End If

			' Set the rect for the cell and add to the childUIElements
			'
			scrollBarElement.Rect = rect
			Me.ChildElements.Add(scrollBarElement)
		End Sub

#End Region  'CreateScrollbarUIElement

#Region "CreateMonthAreaUIElement"

		Private Sub CreateMonthAreaUIElement(ByVal oldElements As UIElementsCollection, ByVal rect As Rectangle)
			Dim monthAreaElement As MonthViewSingle.MonthAreaUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(MonthViewSingle.MonthAreaUIElement), True), MonthViewSingle.MonthAreaUIElement)

			If monthAreaElement Is Nothing Then
				monthAreaElement = New MonthViewSingle.MonthAreaUIElement(Me)
			End If

			' Set the rect for the cell and add to the childUIElements
			'
			monthAreaElement.Rect = rect
			Me.ChildElements.Add(monthAreaElement)
		End Sub

#End Region  ' CreateMonthAreaUIElement

#Region "GetOwnerAreaUIElement"

        Private Function GetOwnerAreaUIElement(ByVal oldElements As UIElementsCollection) As MonthViewSingle.OwnerAreaUIElement
            Dim ownerAreaElement As MonthViewSingle.OwnerAreaUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(MonthViewSingle.OwnerAreaUIElement), True), MonthViewSingle.OwnerAreaUIElement)

            If ownerAreaElement Is Nothing Then
                ownerAreaElement = New MonthViewSingle.OwnerAreaUIElement(Me)
            End If

            Return ownerAreaElement
        End Function

#End Region

#End Region ' PositionChildElements

#End Region  'Methods

#Region "Properties"

#Region "UltraMonthViewSingle"

		''' <summary>
		''' Returns the <see cref="UltraMonthViewSingle"/> control that owns this element.
		''' </summary>
		Public ReadOnly Property UltraMonthViewSingle() As UltraMonthViewSingle
			Get
				Return DirectCast(Me.Control, UltraMonthViewSingle)
			End Get
		End Property

#End Region  ' UltraMonthViewSingle

#Region "BorderStyle"

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Dim umvs As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)
                Return umvs.GetResolvedBorderStyle
            End Get
        End Property

#End Region  ' BorderSides, BorderStyle

#Region "CurrentState"

        ''' <summary>
        ''' A non-negative System.Int64 containing a unique number for any combination of the Selected, Active, ReadOnly, and Enabled states.
        ''' </summary>
        Protected Overrides ReadOnly Property CurrentState() As Long
            Get
                Dim umvs As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)
                Return CInt(umvs.CurrentState)
            End Get
        End Property

#End Region ' CurrentState

#Region "KeyActionMappings"

        Protected Overrides ReadOnly Property KeyActionMappings() As KeyActionMappingsBase
            Get
                Dim umvs As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)
                Return umvs.KeyActionMappings
            End Get
        End Property

#End Region

#Region "BorderSides"

		''' <summary>
		''' Returns the <see cref="System.Windows.Forms.Border3DSide"></see> values describing which sides of the element will have a border drawn around them.
		''' </summary>
		Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
			Get
				Return Border3DSide.All
			End Get
		End Property

#End Region   ' BorderSides

#Region "ChildElementArrayCapacity"

		''' <summary>
		''' Integer value that specifies the initial capacity of the array
		''' that holds the child collection of the element
		''' </summary>
		Protected Overrides ReadOnly Property ChildElementArrayCapacity() As Integer
			Get
				' This element adds at most four children: headers, week numbers, month or owner
				' area, and scrollbar.
				Return 10
			End Get
		End Property

#End Region

#Region "Cursor"

		''' <summary>
		''' Overrides the Cursor Property in UIElement
		''' </summary>
		Public Overrides ReadOnly Property Cursor() As System.Windows.Forms.Cursor
			Get
				' Only the cursor property is resolved; without one the default cursor is
				' returned.
				Dim umvsb As UltraMonthViewSingleBase = DirectCast(Me.Control, UltraMonthViewSingleBase)

				Dim appearance As New AppearanceData()
				Dim requestedProps As AppearancePropFlags = AppearancePropFlags.Cursor

				umvsb.ResolveControlAppearance(appearance, requestedProps)

				If appearance.Cursor IsNot Nothing Then
					Return appearance.Cursor
				End If

				Return System.Windows.Forms.Cursors.Default
			End Get
		End Property

#End Region ' Cursor

#Region "ClipChildren"

		''' <summary>
		''' ClipChildren property that determines whether UIElement's clip siblings.
		''' </summary>
		Protected Overrides ReadOnly Property ClipChildren() As Boolean
			Get
				Return True
			End Get
		End Property

#End Region 'ClipChildren

#Region "IsPrint"

		''' <summary>
		''' Returns true if the owning control is in print mode.
		''' </summary>
		Public Overrides ReadOnly Property IsPrint() As Boolean
			Get
				Return DirectCast(Me.Control, UltraScheduleControlBase).IsPrint
			End Get

		End Property

#End Region 'IsPrint

#Region "PrintColorMode"

		Public Overrides ReadOnly Property PrintColorMode() As ColorRenderMode
			Get
				' Without a PrintDocument, the base color mode applies.
				If DirectCast(Me.Control, UltraScheduleControlBase).PrintDocument IsNot Nothing Then
					Return DirectCast(Me.Control, UltraScheduleControlBase).PrintDocument.PrintColorStyle
				End If

				Return MyBase.PrintColorMode
			End Get
		End Property

#End Region ' PrintColorMode

#End Region  'Properties

    End Class

#End Region   ' UltraMonthViewSingleUIElement Class

End Namespace
