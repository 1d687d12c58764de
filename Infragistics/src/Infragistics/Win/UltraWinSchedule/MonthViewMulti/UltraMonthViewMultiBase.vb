#Region "Imports"
Imports System
Imports Infragistics.Win.Misc
Imports System.Collections
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports System.Runtime.Remoting
Imports System.Globalization
Imports Infragistics.Win.UltraWinSchedule
Imports System.Security.Permissions
#End Region

Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti

	''' <summary>
	''' Element that represents a single day in a multi month view.
	''' </summary>
	''' <remarks>
	''' <para class="body">Class Level : <see cref="UIElement"/></para>
	''' </remarks>
	Partial Public Class DayUIElement
		Inherits TextUIElement

#Region "Member Declarations"
		Private dateValue As DateTime = DateTime.Today

		Private cachedDay As Day = Nothing
		Private visibleWeek As Integer = 0

		' Reference to the control instance
		Private monthViewControl As UltraMonthViewMultiBase = Nothing

		' Cache for border sides
		Private cachedBorderSides As System.Windows.Forms.Border3DSide = CType(0, System.Windows.Forms.Border3DSide)

		Private accessibleObjectValue As AccessibleObject = Nothing

		' Cache constant characteristics for this element. For example
		' color, font, etc.
		'
		Friend Shared defaultAppData As AppearanceData

		''' <summary>
		''' These are the class-wide defaults: a transparent background, and the day number
		''' right-aligned and vertically centred.
		''' </summary>
		Shared Sub New()
			defaultAppData = New AppearanceData()
			defaultAppData.BackColor = Color.Transparent
			defaultAppData.TextHAlign = HAlign.Right
			defaultAppData.TextVAlign = VAlign.Middle
		End Sub

#End Region ' Member Declarations

#Region " Constructor "
		''' <summary>
		''' Initializes a new instance of the <see cref="DayUIElement"/> class.
		''' </summary>
		''' <param name="parent">Parent element</param>
		''' <param name="date">Date represened by this element</param>
		''' <param name="visibleWeek">Visible week returned from VisibleMonth.GetVisibleWeekIndex method</param>
		Public Sub New(ByVal parent As UIElement, ByVal [date] As DateTime, ByVal visibleWeek As Integer)
			' Set the intitial text to just be the day number by passing
			' the numeral as a string for initialText constructor.
			'
			MyBase.New(parent, [date].Day.ToString())

			Me.dateValue = [date]
			Me.visibleWeek = visibleWeek

			' Reference to the control instance
			'
			Me.monthViewControl = DirectCast(Me.ControlElement.UltraControl, UltraMonthViewMultiBase)

			' Calculate the border sides for this instance
			'
			Me.cachedBorderSides = Me.CalculateBorderSides()

			' The date is the element's primary context, so searches by date can reach it.
			Me.PrimaryContext = Me.dateValue

		End Sub 'New

#End Region ' Constructor

		''' <summary>
		''' Reset reuses this element for another date. The cached Day, context, text and border
		''' sides are all rebuilt, because each depends on the date or the week.
		''' </summary>
		Friend Sub Reset(ByVal [date] As DateTime, ByVal visibleWeek As Integer)
			Me.dateValue = [date]
			Me.visibleWeek = visibleWeek

			' Reset cached day
			'
			Me.cachedDay = Nothing

			Me.PrimaryContext = Me.dateValue

			Me.Text = Me.dateValue.Day.ToString()

			Me.cachedBorderSides = Me.CalculateBorderSides()
		End Sub 'Reset

		''' <summary>
		''' In partial-border mode the right side is always drawn, and the other sides are added
		''' only where no neighbouring cell or header supplies that line. With the mode off, every
		''' side is drawn.
		''' </summary>
		Private Function CalculateBorderSides() As System.Windows.Forms.Border3DSide
			' If PartialDayBorder is set to false then all borders must be displayed
			'
			If Not Me.monthViewControl.MonthSizeInfo.IsPartialDayBorder Then
				Return Border3DSide.All
			End If

			Dim border3dSides As Border3DSide = Border3DSide.Right
			Dim currentMonth As VisibleMonth = Me.VisibleMonth

			' The first visible week draws its own top line only when there is no day-of-week
			' header above it to border it.
			If Me.visibleWeek = 0 AndAlso _
				Not currentMonth.HasDayOfWeekHeader Then
				border3dSides = border3dSides Or Border3DSide.Top
			End If

			' The first column draws its own left line only when there is no week-number column
			' beside it.
			If Not Me.monthViewControl.WeekNumbersVisible AndAlso _
				Me.dateValue.DayOfWeek = Me.monthViewControl.MonthSizeInfo.FirstVisibleDayOfWeek Then
				border3dSides = border3dSides Or Border3DSide.Left
			End If

			' Only set the left and top borders if ShowsLeadingDays is
			' set to false and the visible month is 'Lagging' 
			' (i.e. real month precedes in increasing order of month)
			'
			' also don't show the top and left borders for the second
			' week on this month if the first week is shared by the previous motnh
			'
			If Not currentMonth.ShowsLeadingDays AndAlso Not Me.monthViewControl.PlaceHoldersVisible Then

				If Me.visibleWeek = 0 Then
					' The 1st of the month sits mid-row when it is not the first visible day of
					' the week. With the leading cells empty, it must then draw its own left edge.
					If (Me.dateValue.Day = 1 AndAlso _
						Me.dateValue.DayOfWeek <> Me.monthViewControl.MonthSizeInfo.FirstVisibleDayOfWeek) Then
						border3dSides = border3dSides Or Border3DSide.Left
					End If

					' When leading days and placeholders are hidden, the first week returns
					' without a bottom line. In that case the second week draws the shared line as
					' its top (below).
					Return border3dSides
				ElseIf Me.visibleWeek = 1 Then
					border3dSides = border3dSides Or Border3DSide.Top
				End If
			End If

			Return border3dSides Or Border3DSide.Bottom
		End Function 'CalculateBorderSides

		Public ReadOnly Property [Date]() As DateTime
			Get
				Return Me.dateValue
			End Get
		End Property 'Date

		Public ReadOnly Property Day() As Day
			Get
				' The Day is fetched on first use and kept until Reset clears it.
				If Me.cachedDay Is Nothing Then
					Me.cachedDay = Me.monthViewControl.CalendarInfo.GetDay(Me.dateValue, True)
				End If

				Return Me.cachedDay
			End Get
		End Property 'Day

		Public ReadOnly Property IsLeading() As Boolean
			Get

				Dim currentMonth As VisibleMonth = Me.VisibleMonth

				' If there is no visible month or if this is being used
				' as a placeholder then there are no leading days
				'
				If Nothing Is currentMonth OrElse Nothing Is currentMonth.Month Then
					Return False
				End If

				' If the month index of the date is equal to the 
				' visible month then it is not a placeholder date.
				' No further processing is necessary.
				'
				If currentMonth.Month.MonthNumber = Me.dateValue.Month Then
					Return False
				End If

				' Create datetime from first day of month
				'
				Dim firstDayOfMonth As New DateTime(currentMonth.Month.Year.YearNumber, currentMonth.Month.MonthNumber, 1)

				' If the date is less than the first day of the month
				' than it must be a leading placeholder day.
				'
				Return (Me.dateValue < firstDayOfMonth)
			End Get
		End Property 'IsLeading

		Public ReadOnly Property IsTrailing() As Boolean
			Get

				Dim currentMonth As VisibleMonth = Me.VisibleMonth

				' If there is no visible month or if this is being used
				' as a placeholder then there are no trailing days
				'
				If Nothing Is currentMonth OrElse Nothing Is currentMonth.Month Then
					Return False
				End If

				' If the month index of the date is equal to the 
				' visible month then it is not a placeholder date.
				' No further processing is necessary.
				'
				If currentMonth.Month.MonthNumber = Me.dateValue.Month Then
					Return False
				End If

				' Create datetime from last day of month
				'
				Dim lastDayOfMonth As New DateTime(currentMonth.Month.Year.YearNumber, currentMonth.Month.MonthNumber, currentMonth.Month.DaysInMonth)

				' If the date is greater than the last day of the month
				' than it must be a trailing placeholder day.
				'
				Return (lastDayOfMonth < Me.dateValue)
			End Get
		End Property 'IsTrailing

		Private ReadOnly Property VisibleMonth() As VisibleMonth
			Get
				Return TryCast(Me.GetContext(GetType(VisibleMonth), True), VisibleMonth)
			End Get
		End Property

		''' <summary>
		''' Returns the default appearance objects that are to be used by the
		''' element instance. This function is called once per class at run time
		''' and should be overridden by derived classes to return the appearance
		''' object that should be used as the default for that class.
		''' </summary>
		''' <param name="appearance">The appearance object to be modified </param>
		''' <param name="requestedProps">Bitflags indicating which AppearanceData members to resolve</param>
		''' <remarks>
		''' <p class="note">
		''' <b>Note</b>: If the element needs to set an AppearanceData with a meta appearance 
		''' value (i.e. a value of Default or Empty) then the element should make that 
		''' assignment programatically, since searching up the element hierarchy for these 
		''' two values is expensive.
		''' </p>
		''' </remarks>
		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

			' Consult CalendarInfo.IsDateEnabled method before resolving
			' the day appearance.
			'
			Me.Enabled = Me.monthViewControl.CalendarInfo.IsDateEnabled(Me.dateValue)

			Me.monthViewControl.ResolveDayAppearance(Me.dateValue, Me.VisibleMonth, appearance, requestedProps, False)
		End Sub 'InitAppearance

		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				' TabStops & Common Look
				'
				If (Me.monthViewControl.CalendarLook.ViewStyle = ViewStyle.Office2003 OrElse Me.monthViewControl.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005) AndAlso _
					Me.Date.Date = DateTime.Today AndAlso Me.monthViewControl.BorderStyleDay = UIElementBorderStyle.Default Then
					Return UIElementBorderStyle.Solid
				End If


				Return Me.monthViewControl.BorderStyleDayResolved
			End Get
		End Property

		' Added BorderSides property.
		' 
		Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
			Get
				' When this day and the previous day both show dotted or dashed borders, the left
				' side is dropped. The shared edge is then drawn once, by the previous day's right
				' side.
				If Me.DisplaysSpecialBorders AndAlso Me.PreviousDayDisplaysSpecialBorders Then
					Return Me.cachedBorderSides And Not Border3DSide.Left
				End If

				Return Me.cachedBorderSides
			End Get
		End Property

		' Overode ContinueDescendantSearch so you can get the date context element
		' pass in a day
		'
		Protected Overrides Overloads Function ContinueDescendantSearch(ByVal type As System.Type, ByVal contexts() As Object) As Boolean
			Dim len As Integer

			' If no context didn't pass in a data then continue the search
			'
			If contexts Is Nothing Then
				Return True
			End If

			len = contexts.Length

			' loop over the contexts and cancel further searches if we
			' get a negative match
			'
			For i As Integer = 0 To len - 1
				If TypeOf contexts(i) Is DateTime Then
					' The first DateTime or Day context decides the result, and the contexts after
					' it are not checked. DateTime matches compare the date part only.
					Return Me.dateValue.Date = CType(contexts(i), DateTime).Date
				ElseIf TypeOf contexts(i) Is Day Then
					Dim d As Day = CType(contexts(i), Day)

					' Once the Day is cached, a match requires the same instance rather than an
					' equal date.
					If Not Nothing Is Me.cachedDay Then
						Return Me.cachedDay Is d
					End If

					Return d.Date = Me.dateValue.Date
				End If
			Next

			' by default we will return true and continue the search if necessary
			'
			Return True
		End Function 'ContinueDescendantSearch

		' Always draw the background color if it is set
		'
		Protected Overrides ReadOnly Property DrawsBackColor() As Boolean
			Get
				Return True
			End Get
		End Property 'DrawsBackColor

		' Overrode DrawImage method
		'
		Protected Overrides Overloads Sub DrawImage(ByRef drawParams As UIElementDrawParams)
			' In Text mode no image is drawn, even when the appearance supplies one.
			If DayDisplayStyle.Text = Me.monthViewControl.DayDisplayStyle Then
				Return
			End If

			Dim dayImage As Image = TryCast(drawParams.AppearanceData.Image, Image)

			If dayImage Is Nothing Then
				Return
			End If

			Dim imageRect As Rectangle = System.Drawing.Rectangle.Ceiling(dayImage.GetBounds(GraphicsUnit.Pixel))
			Dim clipRect As Rectangle = Me.RectInsideBorders
			Dim saveClipRegion As Region = Nothing

			' The clip is narrowed only when borders take up part of the rect. Graphics.Clip
			' returns a copy and its setter copies the region, so both r and the saved region can
			' be disposed here.
			If clipRect.Width < Me.Rect.Width OrElse clipRect.Height < Me.Rect.Height Then
				saveClipRegion = drawParams.Graphics.Clip

				Dim r As New Region(clipRect)

				drawParams.Graphics.Clip = r
				r.Dispose()

			End If

			DrawUtility.AdjustHAlign(drawParams.AppearanceData.ImageHAlign, imageRect, clipRect)
			DrawUtility.AdjustVAlign(drawParams.AppearanceData.ImageVAlign, imageRect, clipRect)

			If MyBase.Enabled Then
				drawParams.DrawImage(dayImage, imageRect, New Rectangle(Point.Empty, dayImage.Size), Nothing)
			Else
				Dim disabledImage As Image
				' A disabled image is built on every draw and disposed right after it is drawn.
				disabledImage = DrawUtility.CreateDisabledImage(dayImage, Color.Transparent)
				drawParams.DrawImage(disabledImage, imageRect, New Rectangle(Point.Empty, disabledImage.Size), Nothing)
				disabledImage.Dispose()
			End If

			' restore the drawing surface's original clip region
			'
			If Not Nothing Is saveClipRegion Then
				drawParams.Graphics.Clip = saveClipRegion

				saveClipRegion.Dispose()
			End If
		End Sub 'DrawImage

		''' <summary>
		''' Draws the foreground of the element.
		''' </summary>
		''' <param name="drawParams">The <see cref="UIElementDrawParams"/> that used to draw the element.</param>
		''' <remarks>
		''' <para class="body">Principle Class: <see cref="UIElement"/></para>
		''' <seealso cref="UIElementDrawParams"/>
		''' </remarks>
		Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
			' Draw the text based on the DayDisplayStyle
			Dim displayStyle As DayDisplayStyle = Me.monthViewControl.DayDisplayStyle

			Select Case displayStyle
				Case DayDisplayStyle.Image
					' draw the text only if there is no image
					'
					If Not TypeOf drawParams.AppearanceData.Image Is Image Then
						' The font override is applied to the draw appearance before the base
						' class draws the text, so it affects only this draw.
						If Me.monthViewControl.OverrideFontSettings Then
							Me.monthViewControl.InitializeFontOverride(drawParams.AppearanceData)
						End If
						MyBase.DrawForeground(drawParams)
					End If

				Case Else
					' In all other modes the text is always drawn
					'
					If Me.monthViewControl.OverrideFontSettings Then
						Me.monthViewControl.InitializeFontOverride(drawParams.AppearanceData)
					End If

					MyBase.DrawForeground(drawParams)

			End Select
		End Sub 'DrawForeground

		''' <summary>
		''' Returns the specified context associated with this
		''' element, or with one of this element's ancestor
		''' elements.
		''' </summary>
		''' <param name="type">The requested type of context to look for.</param>
		''' <returns>Returns the specified context object or Nothing if one was can be found.</returns>
		''' <remarks>
		'''<p class="note">
		'''<b>Note</b>: This method checks this element for the specified context and then
		''' traverses the element's ancestors looking for a context that is either of the specified
		''' type or a type derived from it.</p>
		''' 
		''' </remarks>
		Public Overrides Function GetContext(ByVal type As Type, ByVal checkParentElementContexts As Boolean) As Object
			' Asking for a Day context creates and caches the Day through the property.
			If type Is GetType(Day) Then
				' Use property so we will get a day if we need to create it and 
				' cache it
				'
				Return Me.Day
			End If

			If type Is GetType(DateTime) Then
				Return Me.dateValue
			End If

			' if we didn't find a context then delagate to our parent
			'
			If Not Nothing Is Me.Parent Then
				' Parent contexts are consulted only when the caller asks for them. Without that
				' flag, any type other than Day or DateTime yields Nothing.
				If checkParentElementContexts Then
					Return Me.Parent.GetContext(type)
				End If
			End If

			' No context was found
			'
			Return Nothing
		End Function 'GetContext

		''' <summary>
		''' Returned the item that this element represents.
		''' </summary>
		Public Overrides ReadOnly Property SelectableItem() As ISelectableItem
			Get
				' When alternate date ranges are in use, selection works on the Day's alternate
				' item instead of the Day itself.
				If Me.monthViewControl.UseAlternateSelectedDateRanges Then
					Return Me.Day.AlternateSelectableItem
				End If

				' Obtain the Day by using the Day property. This will create the day 
				' instance if neccessary.
				'
				Return Me.Day
			End Get
		End Property ' SelectableItem

		' Overrode DrawsFocusRect property
		'
		Protected Overrides ReadOnly Property DrawsFocusRect() As Boolean
			Get
				Dim activeDay As Day = Me.monthViewControl.CalendarInfo.ActiveDay

				If Not Nothing Is activeDay Then
					Return activeDay.Date = Me.dateValue
				End If

				Return False
			End Get
		End Property 'DrawsFocusRect

#Region "Day Tooltip"

		' Overrode OnMouseHover and OnMouseLeave to display a day tooltip
		'
		Protected Overrides Sub OnMouseHover()
			MyBase.OnMouseHover()

			' Tooltips are not shown or hidden at design time.
			If Not Me.monthViewControl.IsDesignMode Then
				Me.monthViewControl.DisplayDayToolTip(Me.dateValue)
			End If
		End Sub 'OnMouseHover

		Protected Overrides Sub OnMouseLeave()

			' The tooltip is hidden before the base class processes the leave.
			If Not Me.monthViewControl.IsDesignMode Then
				Me.monthViewControl.HideDayToolTip()
			End If

			MyBase.OnMouseLeave()
		End Sub 'OnMouseLeave

#End Region ' Day Tooltip

#Region "Adjust TextUIElement's DisplayRect"

		' Added code to extend the text rect outside of the element because when
		' the items are hot tracked, its respective member of the appearance
		' otherLevelAppearance has BorderAlpha set in which case the border gets
		' drawn. We want the text to extend into the border area since that's
		' how we and the month calendar in Outlook used to calculate the bounds
		' of this text element but since we introduced 3d borders virtually
		' all the other elements (except the text elements) are calculated
		' without including the border area. That's why we need to extend
		' the text element's rect outside of the element's bounds to include
		' the border area.
		'
		''' <summary>
		''' Adjusts the display of the text element by specified left and top
		''' offsets and width and height adjustments.
		''' </summary>
		''' <param name="displayRect">The rectangle to be adjusted</param>
		Protected Overrides Sub AdjustTextDisplayRect(ByRef displayRect As Rectangle)
			Dim appData As New AppearanceData()
			Dim reqProps As AppearancePropFlags = AppearancePropFlags.TextHAlign Or AppearancePropFlags.TextVAlign
			Dim adj As Size = Me.monthViewControl.MonthSizeInfo.TextUIElementAdjustment

			Me.InitAppearance(appData, reqProps)

			' The width always grows by the adjustment. The rect moves left for every horizontal
			' alignment except Left. Example: adjustment (2,1) with right-aligned text gives X - 2
			' and Width + 2, so the text area reaches into the left border.
			displayRect.Width += adj.Width

			Select Case appData.TextHAlign
				Case HAlign.Center
					displayRect.X -= adj.Width
				Case HAlign.Right
					displayRect.X -= adj.Width
				Case HAlign.Left
				Case Else
					displayRect.X -= adj.Width
			End Select

			' Top alignment moves the rect up, while Bottom and any unlisted value move it down.
			' Middle keeps the rect's vertical position.
			Select Case appData.TextVAlign
				Case VAlign.Top
					displayRect.Y -= adj.Height
				Case VAlign.Bottom
					displayRect.Y += adj.Height
				Case VAlign.Middle
				Case Else
					displayRect.Y += adj.Height
			End Select
		End Sub ' AdjustTextDisplayRect

#End Region ' Adjust TextUIElement's DisplayRect

#Region "AutoAppointmentDialog"

		Protected Overrides Sub OnDoubleClick(ByVal isAdjustableArea As Boolean)
			Dim multiView As UltraMonthViewMulti = TryCast(Me.monthViewControl, UltraMonthViewMulti)
			' The dialog opens only on UltraMonthViewMulti with AutoAppointmentDialog on, and only
			' for enabled dates. The base double-click handling runs in every case.
			If Not multiView Is Nothing AndAlso multiView.AutoAppointmentDialog AndAlso Me.monthViewControl.CalendarInfo.IsDateEnabled(Me.dateValue) Then
				Dim dayOfWeekInfo As DayOfWeek = multiView.CalendarInfo.DaysOfWeek(Me.dateValue.DayOfWeek)
				If Not dayOfWeekInfo Is Nothing Then
					Dim workDayStartTime As DateTime = dayOfWeekInfo.WorkDayStartTime
					Dim workDayEndTime As DateTime = dayOfWeekInfo.WorkDayEndTime

					' Only the time of day is taken from the work-day settings, and the date comes
					' from this cell. Example: 08:30 to 17:00 becomes 08:30 to 17:00 on the
					' clicked day. Milliseconds are dropped.
					workDayStartTime = New DateTime(Me.dateValue.Year, Me.dateValue.Month, Me.dateValue.Day, workDayStartTime.Hour, workDayStartTime.Minute, workDayStartTime.Second)
					workDayEndTime = New DateTime(workDayStartTime.Year, workDayStartTime.Month, workDayStartTime.Day, workDayEndTime.Hour, workDayEndTime.Minute, workDayEndTime.Second)

					multiView.CalendarInfo.DisplayAppointmentDialog(workDayStartTime, workDayEndTime, True)
				End If
			End If

			MyBase.OnDoubleClick(isAdjustableArea)
		End Sub

#End Region ' AutoAppointmentDialog

#Region "IsWantsMouseHoverNotification"

		Protected Overrides ReadOnly Property WantsMouseHoverNotification() As Boolean
			Get
				Return True
			End Get
		End Property

#End Region ' IsWantsMouseHoverNotification

#Region "DisplaysSpecialBorders"

		Private Function MayDisplaySpecialBorders() As Boolean
			Dim style As UIElementBorderStyle = Me.BorderStyle

			' Only dotted and dashed styles count, so solid and other styles never take the
			' shared-edge path.
			Return style = UIElementBorderStyle.Dotted OrElse style = UIElementBorderStyle.Dashed
		End Function 'MayDisplaySpecialBorders

		' Added DisplaysSpecialBorders and PreviousDayDisplaysSpecialBorders functions.
		Private Function DisplaysSpecialBorders() As Boolean
			If Not Me.MayDisplaySpecialBorders() Then
				Return False
			End If

			' InitAppearance is called here only for border color and alpha. It also refreshes
			' Enabled as a side effect.
			Dim borderAppData As New AppearanceData()
			Dim reqProps As AppearancePropFlags = AppearancePropFlags.BorderColor Or AppearancePropFlags.BorderAlpha
			Me.InitAppearance(borderAppData, reqProps)

			' AndAlso binds tighter than OrElse. The test reads as: Transparent, or (UseAlphaLevel
			' and AlphaLevel 0).
			If borderAppData.BorderAlpha = Alpha.Transparent OrElse borderAppData.BorderAlpha = Alpha.UseAlphaLevel AndAlso borderAppData.AlphaLevel = 0 Then
				Return False
			End If

			If borderAppData.BorderColor = Color.Transparent Then
				Return False
			End If

			Return True
		End Function 'DisplaysSpecialBorders

		Private Function PreviousDayDisplaysSpecialBorders() As Boolean
			If Nothing Is Me.Parent Then
				Return False
			End If

			' The previous day is the previous sibling in the parent's child list. The first
			' child, or a sibling that is not a day element, counts as having no special borders.
			Dim index As Integer = Me.Parent.ChildElements.IndexOf(Me)
			If 0 = index Then
				Return False
			End If

			Dim prev As DayUIElement = TryCast(Me.Parent.ChildElements(index - 1), DayUIElement)
			Return Not Nothing Is prev AndAlso prev.DisplaysSpecialBorders()
		End Function 'PreviousDayDisplaysSpecialBorders

		' Retuns true if the this day element is adjacent to the week numbers
		Private Function AdjacentToWeekNumbers() As Boolean
			If Nothing Is Me.Parent Then
				Return False
			End If

			' Only the first child of the parent can touch the week-number column.
			Dim index As Integer = Me.Parent.ChildElements.IndexOf(Me)
			If 0 <> index Then
				Return False
			End If

			Dim ctrl As UltraMonthViewMultiBase = Me.monthViewControl
			Return Not Nothing Is ctrl AndAlso ctrl.WeekNumbersVisible
		End Function 'AdjacentToWeekNumbers

#End Region ' DisplaysSpecialBorders

#Region "PositionChildElements"

		' Overrode PositionChildElements to adjust the size and position
		' of the day element based on border styles.
		'
		''' <summary>
		''' Overrides <see cref="UIElement.PositionChildElements"/>
		''' </summary>
		''' <remarks>
		''' <p class="note"><b>Note</b> When overriding <b>PositionChildElements</b> you should typically 
		''' assign every child element's <see cref="UIElement.Rect"/> directly of indirectly through the <see cref="UIElement.SetPerformAutoSize"/> method.
		''' </p>
		''' </remarks>
		Protected Overrides Sub PositionChildElements()
			' Sides are recomputed here rather than read from cachedBorderSides. When every side
			' is drawn, the rect is left as the base laid it out.
			Dim sides As Border3DSide = Me.CalculateBorderSides()

			If Border3DSide.All = sides Then
				Exit Sub
			End If

			Dim elementRect As System.Drawing.Rectangle = Me.rectValue

			Dim savedSelectedButtonsExist As Boolean = Me.DisplaysSpecialBorders AndAlso Me.PreviousDayDisplaysSpecialBorders

			' A missing left border is covered by growing the rect one pixel to the left, so this
			' day overlaps its neighbour's right border line. This is skipped when the neighbour's
			' special border has to stay visible, and for the first cell next to the week numbers.
			' Example: X 10 and Width 30 become X 9 and Width 31.
			If (sides And Border3DSide.Left) = 0 AndAlso Not savedSelectedButtonsExist AndAlso Not Me.AdjacentToWeekNumbers() Then
				elementRect.X -= 1
				elementRect.Width += 1
			End If

			' Without a top border, every week except the first visible one is shrunk one pixel
			' from the top. For example, Y 20 and Height 18 become Y 21 and Height 17.
			If (sides And Border3DSide.Top) = 0 Then
				Dim week As WeekUIElement = TryCast(Me.GetAncestor(GetType(WeekUIElement)), WeekUIElement)
				Dim visibleWeekNumber As Integer = If((Not week Is Nothing), week.VisibleWeekNumber, 0)
				If visibleWeekNumber <> 0 Then
					elementRect.Y += 1
					elementRect.Height -= 1
				End If
			End If

			' A missing bottom border is covered by growing the rect one pixel downward, into the
			' row below.
			If (sides And Border3DSide.Bottom) = 0 Then
				elementRect.Height += 1
			End If

			If (sides And Border3DSide.Right) = 0 Then
				elementRect.Width += 1
			End If

			Me.rectValue = elementRect
		End Sub 'PositionChildElements

#End Region ' PositionChildElements

#Region "Accessibility"
		''' <summary>
		''' Overridden. Returns true as each day element is a separate item.
		''' </summary>
		''' <seealso cref="AccessibilityInstance"/>
		Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' Overridden. Returns an AccessibleObjectWrapper.
		''' </summary>
		''' <remarks><p class="body">This object is used by accessibility application for tasks such as retrieving information about an element or perfoming an action on an element.</p></remarks>
		''' <seealso cref="AccessibleObjectWrapper"/>
		''' <seealso cref="IsAccessibleElement"/>
		Public Overrides ReadOnly Property AccessibilityInstance() As AccessibleObject
			Get
				' The accessible object is created once and reused. The control makes it when
				' available, so a derived control can supply its own.
				If Me.accessibleObjectValue Is Nothing Then
					If Not Me.monthViewControl Is Nothing Then
						' Let the control create an instance so a user can override it.
						' 
						Me.accessibleObjectValue = Me.monthViewControl.CreateAccessibilityInstance(Me)
					Else
						Me.accessibleObjectValue = (New DayAccessibleObject(Me)).AccessibleObject
					End If
				End If


				Return Me.accessibleObjectValue
			End Get
		End Property

		Public Class DayAccessibleObject
			Inherits AccessibleObjectWrapper

			Private ownerElement As DayUIElement = Nothing
			Private monthsInView As VisibleMonths = Nothing
			Private rows As Integer = 0

			Public Sub New(ByVal dayUIElement As DayUIElement)
				If dayUIElement Is Nothing Then
					Throw New ArgumentNullException("dayUIElement")
				End If

				Me.ownerElement = dayUIElement
			End Sub

			Public Overrides ReadOnly Property Bounds() As Rectangle
				Get
					Dim element As UIElement = Me.DayUIElement
					If element Is Nothing Then
						Return Rectangle.Empty
					End If

					Dim ctrl As System.Windows.Forms.Control = element.Control
					' Without a created handle there is nothing to map to screen coordinates.
					If ctrl Is Nothing OrElse Not ctrl.IsHandleCreated Then
						Return Rectangle.Empty
					End If

					Return ctrl.RectangleToScreen(element.ClipRect)
				End Get
			End Property

			''' <summary>
			''' Overridden. Gets a string that describes the default action of the element.
			''' </summary>
			Public Overrides ReadOnly Property DefaultAction() As String
				Get
					Return String.Empty
				End Get
			End Property

			''' <summary>
			''' Overridden. Gets a string that describes the visual appearance of this element.
			''' </summary>
			Public Overrides ReadOnly Property Description() As String
				Get
					Return Nothing
				End Get
			End Property

			''' <summary>
			''' Overridden. Performs the default action associated with this element.
			''' </summary>
			''' <remarks>In days, the default action selects the day.</remarks>
			Public Overrides Sub DoDefaultAction()
				Dim flags As AccessibleSelection = AccessibleSelection.TakeFocus Or AccessibleSelection.TakeSelection
				Me.Select(flags)
			End Sub

			''' <summary>
			''' Overridden. Days have no children.
			''' </summary>
			Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject
				Return Nothing
			End Function

			''' <summary>
			''' Overridden. Returns 0 as days have no children.
			''' </summary>
			Public Overrides Function GetChildCount() As Integer
				Return 0
			End Function

			''' <summary>
			''' Overridden. Gets the child element that has the focus.
			''' </summary>
			''' <returns>Returns 'this' if it has focus otherwise returns null.</returns>
			Public Overrides Function GetFocused() As AccessibleObject
				' Focused and Selected are both derived from State, so the two always agree.
				Dim states As AccessibleStates = Me.State

				If 0 = (states And AccessibleStates.Focused) Then
					Return Nothing
				End If

				Return Me.AccessibleObject
			End Function

			''' <summary>
			''' Overridden. Returns the control on which the elements are being displayed.
			''' </summary>
			''' <returns></returns>
			Protected Overrides Function GetMarshallingControl() As Control
				Return Me.DayUIElement.Control
			End Function

			''' <summary>
			''' Overridden. Gets the child element that is selected.
			''' </summary>
			''' <returns>Returns 'this' if it is selected otherwise returns null.</returns>
			Public Overrides Function GetSelected() As AccessibleObject
				Dim states As AccessibleStates = Me.State

				If 0 = (states And AccessibleStates.Selected) Then
					Return Nothing
				End If

				Return Me.AccessibleObject
			End Function

			''' <summary>
			''' Overridden. Gets a string describing a way to shortcut to perform the default action of the element.
			''' </summary>
			Public Overrides ReadOnly Property Help() As String
				Get
					Return Nothing
				End Get
			End Property


			''' <summary>
			''' Overridden. Returns the accessible object in the specified location.
			''' </summary>
			''' <param name="x">The screen coordinate for the horizontal location.</param>
			''' <param name="y">The screen coordinate for the vertical location.</param>
			''' <returns>The AccessibleObject that represents the day in the given location or null if nothing can be found.</returns>
			''' <remarks>
			''' <p class="note"><b>Note:</b>The basic implementation of this method will recurse to the currently appropriate child of the hit test location until a leaf node is found. At that time the accessible element will be returned.</p>
			''' </remarks>
			Public Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer) As AccessibleObject
				Return MyBase.HitTest(x, y)
			End Function


			Public Overrides Property Name() As String
				Get
					Dim result As String = MyBase.Name

					If result Is Nothing Then
						' When no name is set, the long date in the current culture is used.
						result = Me.DayUIElement.Date.ToLongDateString()
					End If

					Return result
				End Get
				Set(ByVal value As String)
					MyBase.Name = value
				End Set
			End Property

			''' <summary>
			''' Overridden. Returns the accessible object associated with a logically related day.
			''' </summary>
			''' <param name="navdir">The direction as represented by an AccessibleNavigation enum.</param>
			Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject
				Dim navigateToObject As AccessibleObject = Nothing

				Dim ctrl As UltraMonthViewMultiBase = Me.DayUIElement.monthViewControl

				If ctrl Is Nothing Then
					Return Nothing
				End If

				Dim monthElem As MonthUIElement = TryCast(Me.DayUIElement.GetAncestor(GetType(MonthUIElement)), MonthUIElement)
				If monthElem Is Nothing Then
					Return Nothing
				End If

				' These fields are overwritten on every call and then read by
				' GetDayAccessibleObjectVertical, including its recursive calls. They must be set
				' before any vertical lookup runs.
				Me.monthsInView = ctrl.VisibleMonths
				Dim currentMonth As VisibleMonth = monthElem.VisibleMonth
				Dim dimensions As Size = ctrl.MonthDimensionsResolved

				Dim columns As Integer = dimensions.Width
				Me.rows = dimensions.Height

				Dim visibleMonthRow As Integer = currentMonth.Row
				Dim visibleMonthColumn As Integer = currentMonth.Col
				Dim visibleMonthIndex As Integer = currentMonth.Index

				Dim weekElem As WeekUIElement = TryCast(Me.DayUIElement.GetAncestor(GetType(WeekUIElement)), WeekUIElement)

				If Nothing Is weekElem Then
					Return Nothing
				End If

				Dim weeks() As Week = currentMonth.Weeks
				Dim weekList As ArrayList = New ArrayList(weeks)

				Dim weeksCount As Integer = weekList.Count
				Dim weekIndex As Integer = weekList.IndexOf(weekElem.Week)
				Dim visibleDayElements() As DayUIElement = weekElem.VisibleDayElements
				Dim dayList As ArrayList = New ArrayList(visibleDayElements)

				Dim visibleDayElementsCount As Integer = dayList.Count
				Dim visibleDayElementIndex As Integer = dayList.IndexOf(Me.DayUIElement)

				Select Case navdir
					Case AccessibleNavigation.Right
						' within a month, the day navigates to the next day provided its not
						' at the end of the ordered collection. At the month level, you navigate
						' down the columns of the layout. So from last to first column, first to
						' last row
						If (visibleDayElementIndex < visibleDayElementsCount - 1) Then
							' Right and Left first stay inside the week. At the week's edge they
							' jump to the same week index of the neighbouring month in the same
							' layout row, landing on that week's first day (0) or last day (-1).
							' Nothing is returned when the neighbour has fewer weeks.
							navigateToObject = visibleDayElements((visibleDayElementIndex + 1)).AccessibilityInstance
						ElseIf (visibleMonthColumn < columns - 1) Then
							Dim adjacentMonth As VisibleMonth = Me.monthsInView(visibleMonthRow, visibleMonthColumn + 1)

							If (weekIndex < adjacentMonth.Weeks.Length) Then
								navigateToObject = Me.GetDayAccessibleObject(adjacentMonth, weekIndex, 0)
							End If
						End If

					Case AccessibleNavigation.Left
						If (visibleDayElementIndex > 0) Then
							navigateToObject = visibleDayElements((visibleDayElementIndex - 1)).AccessibilityInstance
						ElseIf (visibleMonthColumn > 0) Then
							Dim adjacentMonth As VisibleMonth = Me.monthsInView(visibleMonthRow, visibleMonthColumn - 1)

							If (weekIndex < adjacentMonth.Weeks.Length) Then
								navigateToObject = Me.GetDayAccessibleObject(adjacentMonth, weekIndex, -1)
							End If
						End If

					Case AccessibleNavigation.Next
						' Next and Previous walk in reading order: the rest of the week, then the
						' next or previous week, then the next or previous month by index. Unlike
						' Right and Left, they are not limited to one layout row.
						If (visibleDayElementIndex < visibleDayElementsCount - 1) Then
							navigateToObject = visibleDayElements((visibleDayElementIndex + 1)).AccessibilityInstance
						ElseIf (weekIndex < currentMonth.Weeks.Length - 1) Then
							navigateToObject = Me.GetDayAccessibleObject(currentMonth, weekIndex + 1, 0)
						ElseIf (visibleMonthIndex + 1 < Me.monthsInView.Count) Then
							Dim rightVisibleMonth As VisibleMonth = Me.monthsInView(visibleMonthIndex + 1)
							navigateToObject = Me.GetDayAccessibleObject(rightVisibleMonth, 0, 0)
						End If

					Case AccessibleNavigation.Previous
						If (visibleDayElementIndex > 0) Then
							navigateToObject = visibleDayElements((visibleDayElementIndex - 1)).AccessibilityInstance
						ElseIf (weekIndex > 0) Then
							navigateToObject = Me.GetDayAccessibleObject(currentMonth, weekIndex - 1, -1)
						ElseIf (visibleMonthIndex - 1 >= 0) Then
							Dim leftVisibleMonth As VisibleMonth = Me.monthsInView(visibleMonthIndex - 1)
							navigateToObject = Me.GetDayAccessibleObject(leftVisibleMonth, leftVisibleMonth.Weeks.Length - 1, -1)
						End If

					Case AccessibleNavigation.Up
						If (weekIndex > 0) Then
							navigateToObject = Me.GetDayAccessibleObjectVertical(currentMonth, weekIndex, visibleDayElementIndex, currentMonth, weekIndex - 1, True)
						ElseIf (weekIndex = 0 AndAlso visibleMonthRow > 0) Then
							Dim vm As VisibleMonth = Me.monthsInView(visibleMonthRow - 1, visibleMonthColumn)
							' first week, get the last week of from previous row
							navigateToObject = Me.GetDayAccessibleObjectVertical(currentMonth, weekIndex, visibleDayElementIndex, vm, vm.Weeks.Length - 1, True)
						End If

					Case AccessibleNavigation.Down
						If (weekIndex < currentMonth.Weeks.Length - 1) Then
							navigateToObject = Me.GetDayAccessibleObjectVertical(currentMonth, weekIndex, visibleDayElementIndex, currentMonth, weekIndex + 1, False)
						ElseIf (weekIndex = currentMonth.Weeks.Length - 1 AndAlso visibleMonthRow < Me.rows - 1) Then
							Dim vm As VisibleMonth = Me.monthsInView(visibleMonthRow + 1, visibleMonthColumn)
							' last week, get the first week from next row
							navigateToObject = Me.GetDayAccessibleObjectVertical(currentMonth, weekIndex, visibleDayElementIndex, vm, 0, False)
						End If


				End Select

				' When no day is found in the requested direction, the base wrapper's navigation
				' is used instead.
				If Nothing Is navigateToObject Then
					navigateToObject = MyBase.Navigate(navdir)
				End If

				Return navigateToObject
			End Function

			Public Overrides ReadOnly Property Parent() As AccessibleObject
				Get
					Dim parentObj As AccessibleObject = Nothing
					Dim e As WeekUIElement = TryCast(Me.DayUIElement.GetAncestor(GetType(WeekUIElement)), WeekUIElement)
					If Nothing Is e Then
						parentObj = Nothing
					Else
						parentObj = e.AccessibilityInstance
					End If

					Return parentObj
				End Get
			End Property

			''' <summary>
			''' Overridden. Gets the role of this accessible object.
			''' </summary>
			Public Overrides ReadOnly Property Role() As AccessibleRole
				Get
					Return AccessibleRole.Cell
				End Get
			End Property

			''' <summary>
			''' Overridden. Modifies the selection or moves the keyboard focus of the accessible object.
			''' </summary>
			Public Overrides Sub [Select](ByVal flags As AccessibleSelection)
				' A disabled day ignores all selection and focus requests.
				If Not Me.DayUIElement.Enabled Then
					Return
				End If

				Dim monthCtrl As UltraMonthViewMultiBase = Me.DayUIElement.monthViewControl
				Dim day As ISelectableItem = Me.DayUIElement.SelectableItem

				' Flags are applied in a fixed order: remove, take, add or extend, and focus last.
				' A combined request therefore ends with the day active.
				Dim select_remove As Boolean = AccessibleSelection.RemoveSelection = (AccessibleSelection.RemoveSelection And flags)
				If select_remove Then
					monthCtrl.SelectItem(day, False, True)
				End If

				Dim select_set As Boolean = AccessibleSelection.TakeSelection = (AccessibleSelection.TakeSelection And flags)
				If select_set Then
					monthCtrl.SelectItem(day, False, False)
				End If

				Dim select_add As Boolean = AccessibleSelection.AddSelection = (AccessibleSelection.AddSelection And flags)
				Dim select_extend As Boolean = AccessibleSelection.ExtendSelection = (AccessibleSelection.ExtendSelection And flags)
				If select_add OrElse select_extend Then
					monthCtrl.SelectItem(day, select_extend, select_add)
				End If

				Dim takefocus As Boolean = AccessibleSelection.TakeFocus = (AccessibleSelection.TakeFocus And flags)
				If takefocus Then
					Dim calInfo As UltraCalendarInfo = monthCtrl.CalendarInfo

					If Nothing Is calInfo Then
						Return
					End If

					Dim element As DayUIElement = Me.DayUIElement
					Dim [date] As System.DateTime = element.Date

					' ActiveDay is assigned only when a different day is active.
					Dim isActive As Boolean = Not Nothing Is calInfo.ActiveDay AndAlso calInfo.ActiveDay.Date = [date]

					If Not isActive Then
						' when you activate a day, the activeweek and active dayofweek will
						' be automatically set
						calInfo.ActiveDay = element.Day
					End If
				End If

			End Sub

			''' <summary>
			''' Overridden. Gets the state of this element.
			''' </summary>
			Public Overrides ReadOnly Property [State]() As AccessibleStates
				Get
					Dim aState As AccessibleStates = AccessibleStates.None

					' A disabled day reports only Unavailable, plus Offscreen when it has no
					' bounds.
					If Not Me.DayUIElement.Enabled Then
						aState = aState Or AccessibleStates.Unavailable
					Else
						Dim calInfo As UltraCalendarInfo = Me.DayUIElement.monthViewControl.CalendarInfo
						If Nothing Is calInfo Then
							Return aState
						End If

						Dim element As DayUIElement = Me.DayUIElement

						Dim [date] As System.DateTime = element.Date
						' DaysOfWeek is indexed with the DayOfWeekEnum form of the date's weekday.
						Dim dow As DayOfWeek = calInfo.DaysOfWeek(CType([date].DayOfWeek, DayOfWeekEnum))

						If dow.Visible Then
							Dim day As ISelectableItem = Me.DayUIElement.SelectableItem
							Dim selectable As Boolean = day.IsSelectable
							Dim selected As Boolean = day.IsSelected
							Dim isActive As Boolean = Not Nothing Is calInfo.ActiveDay AndAlso calInfo.ActiveDay.Date = [date]


							aState = aState Or AccessibleStates.Focusable

							If selectable Then
								aState = aState Or AccessibleStates.Selectable
							End If

							If selected Then
								aState = aState Or AccessibleStates.Selected
							End If

							If isActive Then
								aState = aState Or AccessibleStates.Focused
							End If
						Else
							' A day whose weekday is hidden reports Invisible and none of the
							' focus or selection states.
							aState = aState Or AccessibleStates.Invisible
						End If
					End If

					' Bounds are empty before the control handle exists, so the day reports as
					' Offscreen then.
					If Me.Bounds.IsEmpty Then
						aState = aState Or AccessibleStates.Offscreen
					End If

					Return aState
				End Get
			End Property

			''' <summary>
			''' Overridden. gets/sets the value of the element.
			''' </summary>
			''' <remarks>
			''' <p class="note"><b>Note:</b>In days the value is always an empty string and the method is a no-op.</p></remarks>
			Public Overrides Property Value() As String
				Get
					Return String.Empty
				End Get
				Set(ByVal newValue As String)
					' no-op
				End Set
			End Property


			Friend ReadOnly Property DayUIElement() As DayUIElement
				Get
					Return Me.ownerElement
				End Get
			End Property

			Private Function GetDayAccessibleObject(ByVal visibleMonth As VisibleMonth, ByVal weekIndex As Integer, ByVal dayIndex As Integer) As AccessibleObject
				Dim acc As AccessibleObject = Nothing

				' A month with no UI element, or a week index out of range, gives Nothing.
				Dim e As MonthUIElement = visibleMonth.UIElement
				If e Is Nothing Then
					Return Nothing
				End If

				If weekIndex < 0 OrElse weekIndex >= e.VisibleMonth.Weeks.Length Then
					Return Nothing
				End If

				Dim targetWeek As Week = e.VisibleMonth.Weeks(weekIndex)
				Dim wElem As WeekUIElement = TryCast(e.GetDescendant(GetType(WeekUIElement), targetWeek), WeekUIElement)

				If Nothing Is wElem Then
					Return Nothing
				End If

				' An index past the visible days yields Nothing rather than wrapping to another
				' week.
				If dayIndex >= wElem.VisibleDayElements.Length Then
					Return Nothing
				End If

				' -1 stands for the last visible day of the target week.
				If dayIndex = -1 Then
					dayIndex = (wElem.VisibleDayElements.Length - 1)
				End If

				Dim day As DayUIElement = wElem.VisibleDayElements(dayIndex)
				If Not day Is Nothing Then
					acc = day.AccessibilityInstance
				End If

				Return acc
			End Function

			Private Function GetDayAccessibleObjectVertical(ByVal startMonth As VisibleMonth, ByVal startWeekIndex As Integer, ByVal startDayIndex As Integer, ByVal destMonth As VisibleMonth, ByVal destWeekIndex As Integer, ByVal up As Boolean) As AccessibleObject
				Dim acc As AccessibleObject = Nothing

				Dim e1 As MonthUIElement = startMonth.UIElement
				If e1 Is Nothing Then
					Return Nothing
				End If

				Dim e2 As MonthUIElement = destMonth.UIElement
				If e2 Is Nothing Then
					Return Nothing
				End If

				If startWeekIndex < 0 OrElse startWeekIndex >= e1.VisibleMonth.Weeks.Length Then
					Return Nothing
				End If

				If destWeekIndex < 0 OrElse destWeekIndex >= e2.VisibleMonth.Weeks.Length Then
					Return Nothing
				End If

				Dim startWeek As Week = e1.VisibleMonth.Weeks(startWeekIndex)
				Dim destWeek As Week = e2.VisibleMonth.Weeks(destWeekIndex)

				Dim s_weekElem As WeekUIElement = TryCast(e1.GetDescendant(GetType(WeekUIElement), startWeek), WeekUIElement)
				If Nothing Is s_weekElem Then
					Return Nothing
				End If

				Dim d_weekElem As WeekUIElement = TryCast(e2.GetDescendant(GetType(WeekUIElement), destWeek), WeekUIElement)
				If Nothing Is d_weekElem Then
					Return Nothing
				End If

				' normalize the index so it is including the pre/post days.
				' we use a fixed length array so that we can position
				' the existing entries at the right offset in case some of
				' the days are null because they are displayed by another element
				Dim dayCount As Integer = 0

				' The row width is taken from the start month's second week, so the start month
				' must have at least two weeks or this index fails.
				Dim secondWeek As Week = e1.VisibleMonth.Weeks(1)
				Dim elem As WeekUIElement = TryCast(e1.GetDescendant(GetType(WeekUIElement), secondWeek), WeekUIElement)
				If Nothing Is elem Then
					Return Nothing
				End If

				dayCount = elem.VisibleDayElements.Length

				If startDayIndex >= dayCount Then
					Return Nothing
				End If

				' First and last weeks can hold fewer visible day elements than a full row, so
				' both weeks are copied into arrays of the full row width. The first week is
				' right-aligned and the last week is left-aligned, which puts each day in its true
				' column. Example: dayCount 7 and a first week with 3 elements puts them in slots
				' 4 to 6, with slots 0 to 3 left as Nothing.
				Dim destDays(dayCount - 1) As DayUIElement
				Dim startDays(dayCount - 1) As DayUIElement

				Dim s_days() As DayUIElement = s_weekElem.VisibleDayElements
				Dim d_days() As DayUIElement = d_weekElem.VisibleDayElements
				Dim s_dayCount As Integer = s_days.Length
				Dim d_dayCount As Integer = d_days.Length
				Dim offset As Integer

				If startWeekIndex = 0 Then
					' this is the first element so put it at the end of the fixed array
					offset = dayCount - s_dayCount
					Array.Copy(s_days, 0, startDays, offset, s_dayCount)

				ElseIf startWeekIndex = e1.VisibleMonth.Weeks.Length - 1 Then
					' this is the last element so put it at the beginning of the fixed array
					Array.Copy(s_days, 0, startDays, 0, s_dayCount)
				Else
					startDays = s_days
				End If

				If destWeekIndex = 0 Then
					' this is the first element so put it at the end of the fixed array
					offset = dayCount - d_dayCount
					Array.Copy(d_days, 0, destDays, offset, d_dayCount)
				ElseIf destWeekIndex = e2.VisibleMonth.Weeks.Length - 1 Then
					' this is the last element so put it at the beginning of the fixed array
					Array.Copy(d_days, 0, destDays, 0, d_dayCount)
				Else
					destDays = d_days
				End If

				Dim startOffset As Integer = 0, i As Integer

				' startOffset counts the empty slots in front of the first real day, which turns
				' the start position into a column. Example: in the right-aligned first week
				' above, startDayIndex 1 with startOffset 4 targets column 5 of the destination
				' week.
				For i = 0 To startDays.Length - 1
					If Not startDays(i) Is Nothing Then
						Exit For
					End If

					startOffset += 1
				Next i

				' get the element one cell above under similar conditions.

				' the vertical position is based on the relative position of the day
				Dim theDay As DayUIElement = destDays(startDayIndex + startOffset)
				' An empty destination slot makes the search keep walking in the same direction,
				' week by week. At a month edge it moves into the month above or below in the same
				' layout column. The search ends with Nothing when no row is left in that
				' direction.
				If Not theDay Is Nothing Then
					acc = theDay.AccessibilityInstance
				Else
					' DayUIElement objects can be null in the destDays array. That may be the case
					' if the month layout is such that in a particular row there may be no properly
					' visible days (only trailing, leading, or placeholder days). Recursively go
					' through the remaining rows until we find a day element that is not null.
					'
					If up Then
						' get the entry above, if one exists

						' if the destination index is above 0, we simply subtract one an
						' try again
						If destWeekIndex > 0 Then
							acc = GetDayAccessibleObjectVertical(startMonth, startWeekIndex, startDayIndex, destMonth, destWeekIndex - 1, True)
						ElseIf destWeekIndex = 0 Then
							' if the index is at zero then we need to get the previous element
							' and use its last row.
							Dim rowIndex As Integer = destMonth.Row
							Dim colIndex As Integer = destMonth.Col

							' as long as there is a preceding element
							If rowIndex > 0 Then
								' monthsInView and rows are filled in by Navigate, so this helper
								' only works when it is reached through Navigate.
								Dim vm As VisibleMonth = Me.monthsInView(rowIndex - 1, colIndex)

								acc = GetDayAccessibleObjectVertical(startMonth, startWeekIndex, startDayIndex, vm, vm.Weeks.Length - 1, True)
							End If
						End If
					Else
						' get the entry below, if one exists
						If destWeekIndex < destMonth.Weeks.Length - 1 Then
							acc = GetDayAccessibleObjectVertical(startMonth, startWeekIndex, startDayIndex, destMonth, destWeekIndex + 1, False)
						ElseIf destWeekIndex = destMonth.Weeks.Length - 1 Then
							' if our index is at a month boundary then we need to
							' get the next element and use the first row
							Dim rowIndex As Integer = destMonth.Row
							Dim colIndex As Integer = destMonth.Col


							' and there is a row following our row
							If rowIndex < Me.rows - 1 Then
								Dim vm As VisibleMonth = Me.monthsInView(rowIndex + 1, colIndex)

								' fetch the next item and start from its first cell
								acc = GetDayAccessibleObjectVertical(startMonth, startWeekIndex, startDayIndex, vm, 0, False)
							End If
						End If
					End If
				End If
				Return acc
			End Function

		End Class
#End Region ' Accessibility
	End Class

End Namespace
