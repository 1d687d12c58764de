' Labels one block of day-view time slots with hour and minute text and draws the divider lines
' beside them. PositionChildElements picks this block's first slot from the main or the
' additional-time-zone collection, depending on the ancestor descriptor area. It then builds
' either a large hour element with a separate minute element, or one combined label followed by
' optional labels for later slots in the block. Hour formatting comes from the current culture's
' long time pattern through a lazily built shared regex. OnMouseDown records the pressed button so
' that OnDoubleClick opens the appointment dialog only after a left press, and the current-time
' properties report whether and where to draw the now-bar.
#Region " Imports "

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinSchedule
Imports System.Drawing
Imports System.Globalization
Imports System.Text.RegularExpressions

#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule.DayView

	Public Class TimeSlotDescriptorUIElement
		Inherits UIElement

		''' <summary>
		''' Shared settings for the two descriptor font sizes; the small and large sets differ only
		''' in size, 8 versus 16.
		''' </summary>
		Friend Shared ReadOnly SMALL_FONT_NAME As String = "Tahoma"
		Friend Shared ReadOnly SMALL_FONT_SIZE As Integer = 8
		Friend Shared ReadOnly SMALL_FONT_BOLD As DefaultableBoolean = DefaultableBoolean.False
		Friend Shared ReadOnly SMALL_FONT_ITALIC As DefaultableBoolean = DefaultableBoolean.False
		Friend Shared ReadOnly SMALL_FONT_UNDERLINE As DefaultableBoolean = DefaultableBoolean.False
		Friend Shared ReadOnly SMALL_FONT_STRIKEOUT As DefaultableBoolean = DefaultableBoolean.False


		Friend Shared ReadOnly LARGE_FONT_NAME As String = "Tahoma"
		Friend Shared ReadOnly LARGE_FONT_SIZE As Integer = 16
		Friend Shared ReadOnly LARGE_FONT_BOLD As DefaultableBoolean = DefaultableBoolean.False
		Friend Shared ReadOnly LARGE_FONT_ITALIC As DefaultableBoolean = DefaultableBoolean.False
		Friend Shared ReadOnly LARGE_FONT_UNDERLINE As DefaultableBoolean = DefaultableBoolean.False
		Friend Shared ReadOnly LARGE_FONT_STRIKEOUT As DefaultableBoolean = DefaultableBoolean.False

		Public Sub New(ByVal parent As UIElement)
			MyBase.New(parent)
		End Sub


		''' <summary>
		''' Stores the slot index read by PositionChildElements and FirstTimeSlot, along with
		''' position flags. IsFirstCompletelyVisibleDescriptor forces an AM/PM designator into the
		''' label, and IsLastDescriptor adds a bottom line in DrawForeground.
		''' </summary>
		Public Sub New(ByVal parent As UIElement, _
					   ByVal firstTimeSlotIndex As Integer, _
					   ByVal firstVisibleTimeSlotIndex As Integer, _
					   ByVal isFirstDescriptor As Boolean, _
					   ByVal isFirstCompletelyVisibleDescriptor As Boolean, _
					   ByVal isLastDescriptor As Boolean)
			MyBase.New(parent)
			Me._firstTimeSlotIndex = firstTimeSlotIndex
			Me._firstVisibleTimeSlotIndex = firstVisibleTimeSlotIndex
			Me._isFirstDescriptor = isFirstDescriptor
			Me._isFirstCompletelyVisibleDescriptor = isFirstCompletelyVisibleDescriptor
			Me._isLastDescriptor = isLastDescriptor
		End Sub


#Region "PositionChildElements"

		''' <summary>
		''' Rebuilds the children on each layout pass, pulling existing hour and minute elements out
		''' of the previous collection for reuse instead of always constructing new ones.
		''' </summary>
		Protected Overrides Sub PositionChildElements()

			' get the day view
			Dim dayView As UltraDayView = Me.DayView

			Dim rectsNeed As New Rectangle
			Dim rectsMinute As New Rectangle
			Dim rect As Rectangle = Me.RectInsideBorders

			' The previous children are kept in a local so ExtractExistingElement can search them,
			' while clearing the field lets the Add calls below fill a fresh collection.
			Dim childElements As UIElementsCollection = Me.ChildElements
			Me.childElementsCollection = Nothing

			' get an existing hour element
			Dim hourElement As HourUIElement = CType(UIElement.ExtractExistingElement(childElements, _
					GetType(HourUIElement), True), HourUIElement)

			' if an existing hour element cannot be found create a new one
			If hourElement Is Nothing Then
				hourElement = New HourUIElement(Me)
			End If

			' allow large fonts to be used
			hourElement.AllowLargeFont = True

			' get the item for the appropriate time slot
			Dim TimeSlotItem As TimeSlot
			' Depends on the ancestor descriptor area existing, because IsInAdditionalTimeZone
			' dereferences it without a check.
			If Me.IsInAdditionalTimeZone Then
				TimeSlotItem = dayView.TimeSlotsAdditionalTimeZone( _
					Me.FirstTimeSlotIndex)
			Else
				TimeSlotItem = dayView.TimeSlots(Me.FirstTimeSlotIndex)
			End If

			' initially assume larger fonts are used with the time slot descriptor
			Dim useLargeFont As Boolean = dayView.UseLargeFontOnHourElement

			' when using dates instead of times as descriptors determine if large font should be used
			Dim usingCalendarDisplay As Boolean = False
			' Only the slot at index 0 can use calendar display, and only when the first hour has
			' fewer than 2 slots. With hourly slots and more than one slot in total, that first
			' slot also loses the large font.
			Select Case TimeSlotItem.Index

				Case 0

					' if the day view has less than 2 time slots in its first hour (ie. it has hourly time slots)
					If dayView.TimeSlotsInFirstHour < 2 Then

						' and there is more than one time slot displayed in the first hour then
						' do not make the labels large
						If dayView.TotalTimeSlots > 1 Then
							useLargeFont = False
						End If

						' use the first time slot to display the date and 12 AM (hour with large font)
						usingCalendarDisplay = True
					Else
						usingCalendarDisplay = False
					End If
				Case Else
					usingCalendarDisplay = False
			End Select


			Dim myNfi As DateTimeFormatInfo = DateTimeFormatInfo.CurrentInfo

			' Typically "h " on a 12-hour culture or "HH" on a 24-hour one; the padding space is
			' removed by Trim after formatting.
			Dim hourPtn As String = TimeSlotDescriptorUIElement.HourPattern

			Dim is24Hour As Boolean = TimeSlotDescriptorUIElement.Is24Hour

			' Large-font layout puts the hour in a box left of the short divider line and the
			' minute or designator in its own element at the right edge.
			If useLargeFont Then

				hourElement.Text = TimeSlotItem.StartTime.ToString(hourPtn).Trim()

				rectsNeed = rect
				' For example, with Right 60, padding 2, short divider 20 and hour width 18, X =
				' 60 - 2 - 20 - 20 = 18, then shifted to 26, with width 20.
				rectsNeed.X = rect.Right - dayView.TimeSlotDescriptorAreaMetrics.DividerLineEdgePadding - _
							  dayView.TimeSlotDescriptorAreaMetrics.ShortDividerLineLength - _
							  (dayView.TimeSlotDescriptorAreaMetrics.HourSize.Width + 2)
				rectsNeed.X += 8
				rectsNeed.Width = dayView.TimeSlotDescriptorAreaMetrics.HourSize.Width + 2
				rectsNeed.Y += 2
				rectsNeed.Height = dayView.TimeSlotDescriptorAreaMetrics.HourSize.Height + 2
				hourElement.Rect = rectsNeed

				hourElement.TextHAlign = HAlign.Right
				hourElement.TextVAlign = VAlign.Middle

				Me.ChildElements.Add(hourElement)

				' get an existing minute element
				Dim MinuteElement As MinuteUIElement = CType( _
							UIElement.ExtractExistingElement(childElements, _
							GetType(MinuteUIElement), True), MinuteUIElement)

				' if an existing minute element cannot be found create a new one
				If MinuteElement Is Nothing Then
					MinuteElement = New MinuteUIElement(Me)
				End If

				' On a 12-hour clock the minute element shows the designator on the first
				' completely visible descriptor or exactly at 0:00 or 12:00, and otherwise
				' two-digit minutes. For example, 12:00 gives "pm" and 13:30 gives "30".
				If is24Hour = False Then

					' if in first time slot or past noon, time slot is top of the hour, etc.
					' then display AM or PM
					If _
								Me.IsFirstCompletelyVisibleDescriptor OrElse _
								((TimeSlotItem.StartTime.Hour = 12 OrElse TimeSlotItem.StartTime.Hour = 0) _
								 AndAlso TimeSlotItem.StartTime.Minute = 0) Then

						' Hours 12 through 23 count as PM and hours 0 through 11 as AM.
						If TimeSlotItem.StartTime.Hour > 11 Then
							MinuteElement.Text = _
									myNfi.PMDesignator.ToLower(CultureInfo.CurrentCulture)
						Else
							MinuteElement.Text = _
									myNfi.AMDesignator.ToLower(CultureInfo.CurrentCulture)

						End If
					Else
						MinuteElement.Text = TimeSlotItem.StartTime.Minute.ToString("d2")
					End If

				Else

					' 24 hour time display always display minutes
					MinuteElement.Text = TimeSlotItem.StartTime.Minute.ToString("d2")

				End If

				MinuteElement.TextHAlign = HAlign.Center
				MinuteElement.TextVAlign = VAlign.Middle

				rectsMinute = rect
				' Right-aligns a minute-sized box against the divider padding, then widens it to
				' reach the element's right edge.
				rectsMinute.X = rect.Right - dayView.TimeSlotDescriptorAreaMetrics.DividerLineEdgePadding - _
								dayView.TimeSlotDescriptorAreaMetrics.MinuteSize.Width

				rectsMinute.X -= 1
				rectsMinute.Y += 1
				' One slot tall, minus the pixel taken by the top divider line drawn at Y.
				rectsMinute.Height = dayView.TimeSlotHeight - 1
				rectsMinute.Width = rect.Right - rectsMinute.X

				MinuteElement.Rect = rectsMinute

				Me.ChildElements.Add(MinuteElement)

			Else

				' Small-font layout builds one combined label. In 12-hour mode, 13:00 gives "1:00"
				' and 0:00 gives "12 am". Multi-slot blocks get a designator on the first visible
				' descriptor or at hour 12.
				Dim labelsToDisplay As String = TimeSlotItem.StartTime.ToString(hourPtn).Trim()

				Dim h As Integer = TimeSlotItem.StartTime.Hour
				Dim m As Integer = TimeSlotItem.StartTime.Minute

				If dayView.TimeSlotsPerDescriptor > 1 AndAlso Not is24Hour AndAlso _
							(Me.IsFirstCompletelyVisibleDescriptor OrElse _
							TimeSlotItem.StartTime.Hour = 12) Then
					If TimeSlotItem.StartTime.Hour > 11 Then
						labelsToDisplay &= " " & _
								myNfi.PMDesignator.ToLower(CultureInfo.CurrentCulture)
					Else
						labelsToDisplay &= " " & _
								myNfi.AMDesignator.ToLower(CultureInfo.CurrentCulture)

					End If

				ElseIf is24Hour OrElse (h Mod 12 <> 0) OrElse m <> 0 Then

					'The TimeSeparator is a string which is used as the separator between hours and minutes
					labelsToDisplay = (labelsToDisplay & myNfi.TimeSeparator & m.ToString("d2"))

				ElseIf (h = 0 AndAlso m = 0) Then
					labelsToDisplay = _
						(labelsToDisplay & " " & myNfi.AMDesignator.ToLower(CultureInfo.CurrentCulture))
				Else
					labelsToDisplay = _
						(labelsToDisplay & " " & myNfi.PMDesignator.ToLower(CultureInfo.CurrentCulture))
				End If

				hourElement.Text = labelsToDisplay

				rectsNeed = rect

				rectsNeed.Width -= 5
				rectsNeed.Y += 1
				rectsNeed.Height = dayView.TimeSlotHeight - 1

				hourElement.Rect = rectsNeed

				hourElement.TextHAlign = HAlign.Right
				hourElement.TextVAlign = VAlign.Middle

				' only allow larger font to be used based on the above calculations
				hourElement.AllowLargeFont = Not usingCalendarDisplay

				Me.ChildElements.Add(hourElement)

				' HourOnly keeps the single label. EveryTimeSlot adds a label for each later slot
				' in the block, and Alternating adds one for every second slot.
				Select Case dayView.TimeSlotDescriptorLabelStyleResolved

					Case TimeSlotDescriptorLabelStyle.HourOnly

					' Do nothing more.
					Case TimeSlotDescriptorLabelStyle.EveryTimeSlot, TimeSlotDescriptorLabelStyle.Alternating

						Dim addIncrement As Integer

						If dayView.TimeSlotDescriptorLabelStyleResolved _
								= TimeSlotDescriptorLabelStyle.EveryTimeSlot Then
							addIncrement = 1
						Else
							addIncrement = 2
						End If

						' TimeSlotCount is set from outside, starting at 0. With a count of 0 or
						' 1, or a count not above the step, the loop adds no labels.
						Dim currentSlotCount As Integer = TimeSlotCount

						Dim i As Integer = addIncrement

						Do Until i >= currentSlotCount


							hourElement = CType( _
								UIElement.ExtractExistingElement(childElements, _
								GetType(HourUIElement), True), HourUIElement)

							' if an existing hour element cannot be found create a new one
							If hourElement Is Nothing Then
								hourElement = New HourUIElement(Me)
							End If

							labelsToDisplay = TimeSlotItem.StartTime.ToString(hourPtn).Trim()

							h = TimeSlotItem.StartTime.Hour

							' A full block uses the interval's integer value times i. A partial
							' block starts one minute after the first slot's EndTime and then adds
							' the interval value times (i - 1). EndTime is treated as the slot's
							' last included minute here and in ShouldDrawCurrentTimeIndicator. The
							' hour part always stays the first slot's start hour.
							If currentSlotCount = dayView.TimeSlotsPerDescriptor Then
								m = CInt(dayView.TimeSlotInterval) * i
							Else
								m = TimeSlotItem.EndTime.Minute + 1
								m += CInt(dayView.TimeSlotInterval) * (i - 1)
							End If

							' Add the separator and minutes
							Dim sMin As String = m.ToString("d2")
							labelsToDisplay = (labelsToDisplay & myNfi.TimeSeparator & sMin)

							hourElement.Text = labelsToDisplay

							' Each extra label reuses the first label's box, moved down by one or
							' two slot heights for each step.
							rectsNeed.Y += dayView.TimeSlotHeight * addIncrement

							hourElement.Rect = rectsNeed

							hourElement.TextHAlign = HAlign.Right
							hourElement.TextVAlign = VAlign.Middle

							Me.ChildElements.Add(hourElement)

							i += addIncrement

						Loop

						Exit Select
				End Select

			End If

		End Sub

#End Region ' PositionChildElements

#Region " FirstTimeSlot "

		''' <summary>
		''' Always reads the main TimeSlots collection, even when IsInAdditionalTimeZone is true.
		''' </summary>
		Public ReadOnly Property FirstTimeSlot() As TimeSlot
			Get
				Return Me.DayView.TimeSlots(Me._firstTimeSlotIndex)
			End Get
		End Property

#End Region ' FirstTimeSlot

#Region " Draw Methods "

#Region "-- DrawBackColor --"

		''' <summary>
		''' Leaving this empty paints no back color, so whatever lies beneath shows through.
		''' </summary>
		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)

			' We want to overlap the descriptor and timeslot areas

		End Sub

#End Region '-- DrawBackColor --

#Region "-- DrawForeground --"

		''' <summary>
		''' Draws a top line inset by the padding, then per-slot lines, then a bottom line only for
		''' the last descriptor.
		''' </summary>
		Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)

			' get the day view
			Dim dayView As UltraDayView = Me.DayView

			Dim rectInner As Rectangle = Me.RectInsideBorders

			Dim pen As Pen = drawParams.GetPen(DrawCache.PenType.Solid, SystemColors.ControlDark)
			drawParams.Graphics.DrawLine(pen, _
				New Point(rectInner.X + dayView.TimeSlotDescriptorAreaMetrics.DividerLineEdgePadding, rectInner.Y), _
				New Point(rectInner.Right - dayView.TimeSlotDescriptorAreaMetrics.DividerLineEdgePadding, rectInner.Y))

			Dim indexTimeSlot As Integer

			For indexTimeSlot = 0 To dayView.TimeSlotsPerDescriptor - 1

				Dim top As Integer = rectInner.Y + (indexTimeSlot * dayView.TimeSlotHeight)

				' If appropriate, draw a divider line
				If top = Me.ControlElement.GetDescendant( _
					GetType(TimeSlotDescriptorAreaUIElement)).Rect.Top Then

					Dim l As Integer = If(dayView.AdditionalTimeZoneVisible, 0, _
						dayView.TimeSlotDescriptorAreaMetrics.DividerLineEdgePadding)
					Dim r As Integer = If(dayView.AdditionalTimeZoneVisible AndAlso _
						Not Me.TimeSlotDescriptorAreaUIElement.IsMainTimeSlotDescriptorAreaElement, 0, _
						dayView.TimeSlotDescriptorAreaMetrics.DividerLineEdgePadding)

					drawParams.Graphics.DrawLine(pen, New Point(rectInner.X + l, top), _
												 New Point(rectInner.Right - r, top))
				End If

				' Draw the short dividing line between this element and the next
				If indexTimeSlot <> dayView.TimeSlotsPerDescriptor - 1 Then
					drawParams.Graphics.DrawLine(pen, _
						New Point(rectInner.Right - dayView.TimeSlotDescriptorAreaMetrics.ShortDividerLineLength, (rectInner.Y + ((indexTimeSlot + 1) * dayView.TimeSlotHeight))), _
						New Point(rectInner.Right - dayView.TimeSlotDescriptorAreaMetrics.DividerLineEdgePadding, (rectInner.Y + ((indexTimeSlot + 1) * dayView.TimeSlotHeight))))
				End If

			Next indexTimeSlot

			If Me.IsLastDescriptor Then
				drawParams.Graphics.DrawLine(pen, _
					New Point(rectInner.X + dayView.TimeSlotDescriptorAreaMetrics.DividerLineEdgePadding, rectInner.Bottom), _
					New Point(rectInner.Right - dayView.TimeSlotDescriptorAreaMetrics.DividerLineEdgePadding, rectInner.Bottom))
			End If

		End Sub

#End Region ' DrawForeground

#End Region ' Draw Methods

#Region " OnDoubleClick "

		''' <summary>
		''' Acts only when AutoAppointmentDialog is on and the last press was the left button. A
		''' locked active owner stops it. The target slot is found from the current cursor position
		''' rather than from event data, and the dialog opens at that slot's start for the active
		''' owner.
		''' </summary>
		Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)

			MyBase.OnDoubleClick(adjustableArea)

			Dim dayView As UltraDayView = Me.DayView

			If dayView.AutoAppointmentDialog AndAlso _
				Me.lastMouseDownButton = System.Windows.Forms.MouseButtons.Left Then

				If dayView.ActiveOwner IsNot Nothing AndAlso dayView.ActiveOwner.Locked Then
					Return
				End If

				' If in edit mode, end edit mode
				dayView.InPlaceApptEditManager.EndCurrentEdit(True)

				Dim pointInDayView As Point = dayView.PointToClient(System.Windows.Forms.Cursor.Position)

				Dim timeSlotUIElement As TimeSlotUIElement = _
					dayView.TimeSlotNearestPoint(pointInDayView, False)

				If Not timeSlotUIElement Is Nothing Then

					Dim newApptDateTime As DateTime = timeSlotUIElement.StartDateTime

					dayView.DisplayAppointmentDialog(False, _
												  newApptDateTime, dayView.ActiveOwner)

				End If

			End If

		End Sub

#End Region ' OnDoubleClick

#Region " OnMouseDown "

		Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean

			Dim returnValue As Boolean = MyBase.OnMouseDown(e, _
					adjustableArea, captureMouseForElement)

			' Recorded because OnDoubleClick receives no button information.
			Me.lastMouseDownButton = e.Button

			Return returnValue

		End Function

#End Region ' OnMouseDown 

#Region " SelectableItem "

		''' <summary>
		''' Selection is delegated to the time slot nearest the current cursor position, and Nothing
		''' is returned when no slot is found.
		''' </summary>
		Public Overrides ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
			Get

				Dim dayView As UltraDayView = Me.DayView

				Dim pointInDayView As Point = dayView.PointToClient(System.Windows.Forms.Cursor.Position)

				Dim timeSlotUIElement As TimeSlotUIElement = _
					dayView.TimeSlotNearestPoint(pointInDayView, False)

				If Not timeSlotUIElement Is Nothing Then
					Return timeSlotUIElement.SelectableItem
				End If

				Return Nothing

			End Get
		End Property

#End Region ' SelectableItem 

#Region " DayView "

		Friend ReadOnly Property DayView() As UltraDayView
			Get
				' CType throws if the owning control is not an UltraDayView.
				Return CType(Me.Control, UltraDayView)
			End Get
		End Property

#End Region ' DayView

#Region " FirstTimeSlotIndex "

		Friend Property FirstTimeSlotIndex() As Integer
			Get
				Return Me._firstTimeSlotIndex
			End Get
			Set(ByVal Value As Integer)
				Me._firstTimeSlotIndex = Value
			End Set
		End Property

#End Region ' FirstTimeSlotIndex

#Region " FirstVisibleTimeSlotIndex "

		Friend Property FirstVisibleTimeSlotIndex() As Integer
			Get
				Return Me._firstVisibleTimeSlotIndex
			End Get
			Set(ByVal Value As Integer)
				Me._firstVisibleTimeSlotIndex = Value
			End Set
		End Property

#End Region ' FirstVisibleTimeSlotIndex

#Region " IsFirstDescriptor "

		Friend Property IsFirstDescriptor() As Boolean
			Get
				Return Me._isFirstDescriptor
			End Get
			Set(ByVal Value As Boolean)
				Me._isFirstDescriptor = Value
			End Set
		End Property

#End Region ' IsFirstDescriptor

#Region " IsFirstCompletelyVisibleDescriptor "

		Friend Property IsFirstCompletelyVisibleDescriptor() As Boolean
			Get
				Return Me._isFirstCompletelyVisibleDescriptor
			End Get
			Set(ByVal Value As Boolean)
				Me._isFirstCompletelyVisibleDescriptor = Value
			End Set
		End Property

#End Region ' IsFirstCompletelyVisibleDescriptor

#Region " IsLastDescriptor "

		Friend Property IsLastDescriptor() As Boolean
			Get
				Return Me._isLastDescriptor
			End Get
			Set(ByVal Value As Boolean)
				Me._isLastDescriptor = Value
			End Set
		End Property

#End Region ' IsLastDescriptor

#Region "TimeSlotDescriptorAreaUIElement"
		Friend ReadOnly Property TimeSlotDescriptorAreaUIElement() As TimeSlotDescriptorAreaUIElement
			Get
				' TryCast yields Nothing when this element has no descriptor-area ancestor.
				Dim ancestor As TimeSlotDescriptorAreaUIElement = _
					TryCast(Me.GetAncestor( _
						GetType(TimeSlotDescriptorAreaUIElement)), TimeSlotDescriptorAreaUIElement)
				Return ancestor
			End Get
		End Property
#End Region 'TimeSlotDescriptorAreaUIElement

#Region "IsInAdditionalTimeZone"
		Friend ReadOnly Property IsInAdditionalTimeZone() As Boolean
			Get
				Return Not Me.TimeSlotDescriptorAreaUIElement.IsMainTimeSlotDescriptorAreaElement
			End Get
		End Property
#End Region 'IsInAdditionalTimeZone

#Region "ShouldDrawCurrentTimeIndicator"

		''' <summary>
		''' Compares the current time, in minutes since midnight, with each slot in this block and
		''' stops at the end of TimeSlots. For a slot from 9:00 to 9:29, start is 540 and end is
		''' 570, so 9:29 (569) matches but 9:30 (570) does not.
		''' </summary>
		Friend ReadOnly Property ShouldDrawCurrentTimeIndicator() As Boolean
			Get

				' Don't show the current time indicator for additional time zones.
				If Me.IsInAdditionalTimeZone Then
					Return False
				End If

				Dim dayView As UltraDayView = Me.DayView

				If dayView.CurrentTimeIndicatorVisibleResolved = False Then
					Return False
				End If

				Dim currentTime As Integer = DateTime.Now.Hour * 60 + DateTime.Now.Minute

				For timeSlotIndex As Integer = Me.FirstTimeSlotIndex To Me.FirstTimeSlotIndex + dayView.TimeSlotsPerDescriptor - 1

					If Not timeSlotIndex < dayView.TimeSlots.Count Then
						Exit For
					End If

					Dim timeSlotItem As TimeSlot = dayView.TimeSlots(timeSlotIndex)
					Dim startSlotTime As Integer = timeSlotItem.StartTime.Hour * 60 + timeSlotItem.StartTime.Minute
					Dim endSlotTime As Integer = timeSlotItem.EndTime.Hour * 60 + timeSlotItem.EndTime.Minute + 1

					If startSlotTime <= currentTime AndAlso endSlotTime > currentTime Then
						Return True
					End If

				Next timeSlotIndex

				Return False

			End Get
		End Property

#End Region 'ShouldDrawCurrentTimeIndicator

#Region "CurrentTimeIndicatorRect"

		''' <summary>
		''' Returns Rectangle.Empty when no indicator is needed. Otherwise the bar ends at a point
		''' the current minute's share of an hour down the element, so the height is treated as one
		''' hour.
		''' </summary>
		Friend ReadOnly Property CurrentTimeIndicatorRect() As Rectangle
			Get

				If Me.ShouldDrawCurrentTimeIndicator = False Then
					Return Rectangle.Empty
				End If

				Dim dayView As UltraDayView = Me.DayView

				Dim rectInner As Rectangle = Me.RectInsideBorders

				Dim indicatorHeight As Integer
				' Themed Office2003 or VisualStudio2005 looks use a thick bar: 5 pixels for
				' sixty-minute slots and 11 otherwise. Every other case uses 1 pixel.
				If dayView.ThemesActive _
					AndAlso ( _
						dayView.CalendarLook.ViewStyle = ViewStyle.Office2003 _
						OrElse dayView.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005) Then

					indicatorHeight = If(dayView.TimeSlotInterval = TimeSlotInterval.SixtyMinutes, 5, 11)
				Else
					indicatorHeight = 1
				End If

				Dim indicatorWidth As Integer = rectInner.Width - dayView.TimeSlotDescriptorAreaMetrics.DividerLineEdgePadding

				Dim indicatorLeft As Integer = rectInner.X + dayView.TimeSlotDescriptorAreaMetrics.DividerLineEdgePadding

				Dim currentTimePercentage As Double = DateTime.Now.Minute / 60.0
				' For example, with height 60 at minute 30, the offset is 30; with a 1-pixel bar,
				' the top is Y + 29, so the bar sits just above that point.
				Dim indicatorOffset As Integer = CInt(Math.Ceiling(rectInner.Height * currentTimePercentage))
				Dim indicatorTop As Integer = rectInner.Y + indicatorOffset
				indicatorTop -= indicatorHeight

				Return New Rectangle(indicatorLeft, indicatorTop, indicatorWidth, indicatorHeight)

			End Get
		End Property

#End Region 'CurrentTimeIndicatorRect

#Region "TimeSlotCount"

		Friend Property TimeSlotCount() As Integer
			Get
				Return Me._timeSlotCount
			End Get
			Set(ByVal value As Integer)
				Me._timeSlotCount = value
			End Set
		End Property

#End Region ' TimeSlotCount

#Region "-- HourPattern --"

		''' <summary>
		''' Takes the first run of h or H from LongTimePattern. For example, "h:mm:ss tt" gives "h "
		''' and "HH:mm:ss" gives "HH", while no match falls back to "h ". A lone letter gets a
		''' trailing space because .NET reads a one-character format string as a standard format
		''' specifier, not a custom one.
		''' </summary>
		Private Shared ReadOnly Property HourPattern() As String
			Get

				If regex Is Nothing Then
					regex = New Regex("(h+|H+)", RegexOptions.Compiled)
				End If

				' Of the possible time pattern upper/lower case variations, there's only one with an
				' uppercase "H".  This indicates that the plugin will be using a 24 hour clock.
				' Otherwise use 12 hour clock.
				Dim match As Match = regex.Match(DateTimeFormatInfo.CurrentInfo.LongTimePattern)

				If Not match.Success Then
					Return "h "
				ElseIf match.Captures(0).Length = 1 Then
					Return match.Captures(0).Value & " "c
				Else
					Return match.Captures(0).Value
				End If
			End Get
		End Property

		''' <summary>
		''' True when the pattern contains an uppercase H, as with "HH" or "H ", and false for "h ".
		''' </summary>
		Private Shared ReadOnly Property Is24Hour() As Boolean
			Get
				Dim pattern As String = TimeSlotDescriptorUIElement.HourPattern
				Return pattern IsNot Nothing AndAlso pattern.IndexOf("H"c) >= 0
			End Get
		End Property

#End Region '-- HourPattern --

#Region " Member Variables "

		''' <summary>
		''' Created on the first HourPattern read and shared by every instance afterward.
		''' </summary>
		Private Shared regex As Regex = Nothing

		Private _firstTimeSlotIndex As Integer
		Private _firstVisibleTimeSlotIndex As Integer
		Private _isFirstDescriptor As Boolean
		Private _isFirstCompletelyVisibleDescriptor As Boolean
		Private _isLastDescriptor As Boolean
		''' <summary>
		''' Stays None until the first mouse-down, so a double-click without a recorded left press
		''' opens no dialog.
		''' </summary>
		Private lastMouseDownButton As System.Windows.Forms.MouseButtons = System.Windows.Forms.MouseButtons.None
		''' <summary>
		''' Read by PositionChildElements to bound the extra labels; it stays 0 until set, which
		''' leaves the block with only its first label.
		''' </summary>
		Private _timeSlotCount As Integer = 0

#End Region ' Member Variables

	End Class

End Namespace
