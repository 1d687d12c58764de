' Lays out and draws a single appointment box in the day view and turns mouse input on it into
' edit, drag or resize actions. PositionChildElements places an optional symbol element, an
' optional appearance image and the editor's text element, and keeps the text element so the
' display text and its rectangle can later be measured for tooltips. DrawForeground paints the
' left time bar, sized from the part of the appointment visible on the parent's date.
' PointInAdjustableArea feeds the resize cursor, and OnMouseDown records its result so that
' SelectableItem can start a resize instead of returning the appointment.
Imports System.Windows.Forms
Imports System.Drawing


Namespace Infragistics.Win.UltraWinSchedule.DayView

    Partial Public Class AppointmentUIElement
        Inherits UIElement


        ''' <summary>
        ''' Default font settings exposed as shared values for other code to read; nothing shown in
        ''' this class uses them.
        ''' </summary>
        Friend Shared ReadOnly FONT_NAME As String = "Tahoma"
        Friend Shared ReadOnly FONT_SIZE As Integer = 8
        Friend Shared ReadOnly FONT_BOLD As DefaultableBoolean = DefaultableBoolean.False
        Friend Shared ReadOnly FONT_ITALIC As DefaultableBoolean = DefaultableBoolean.False
        Friend Shared ReadOnly FONT_UNDERLINE As DefaultableBoolean = DefaultableBoolean.False
        Friend Shared ReadOnly FONT_STRIKEOUT As DefaultableBoolean = DefaultableBoolean.False

        ''' <summary>
        ''' Horizontal space reserved for the color bar plus two pixels. Layout, the in-place editor
        ''' position, and body versus color-bar hit-testing all use this same offset, so they stay
        ''' aligned.
        ''' </summary>
        Friend Shared ReadOnly LEFT_MARGIN As Integer = TimeSlotUIElement.COLOR_BAR_WIDTH + 2

        Public Sub New(ByVal parent As UIElement, ByVal appt As Appointment)
            MyBase.New(parent)
            MyBase.PrimaryContext = appt
        End Sub

        Protected Overrides Sub PositionChildElements()
            ' Clearing the measurement cache here means the next AppointmentTextFits read measures
            ' against the text element produced by this layout, not a stale one.
            wasTextMeasured = False
            lastApptTextElement = Nothing
            Dim dayViewControl As UltraDayView = DayView
            Dim currentAppointment As Appointment = Me.Appointment

            ' The parent supplies the date being shown, and it is stored on the control before any
            ' child is built, so children can read it during this pass.
            dayViewControl.childElementsPositioningDate = DirectCast(Me.Parent.GetContext(GetType(Date)), Date)
            Dim remainingRect As Rectangle = New Rectangle(0, 0, 0, 0)

            remainingRect = RectInsideBorders

            ' When printing, the content area is limited to the clip rectangle so children are not
            ' laid out past the printed region.
            If dayViewControl.IsPrint Then
                remainingRect.Intersect(ClipRect)
            End If

            ' The old collection is captured before it is cleared so that ExtractExistingElement
            ' can reuse a matching editor element instead of creating a new one on every layout.
            Dim existingChildElements As UIElementsCollection = ChildElements

            childElementsCollection = Nothing

            Dim symbolElement As SymbolCharactersUIElement = New SymbolCharactersUIElement(Me, currentAppointment)
            Dim symbolSize As Size = symbolElement.GetSize(remainingRect.Height)

            ' The symbol element is only added when it reports a non-empty size. Otherwise it is
            ' dropped and the text keeps the full width.
            If symbolSize <> Size.Empty Then
                symbolElement.Rect = New Rectangle(remainingRect.Left + LEFT_MARGIN, remainingRect.Top + 4, symbolSize.Width, symbolSize.Height)
                Me.ChildElements.Add(symbolElement)
            Else
                symbolElement = Nothing
            End If

            Dim appt As IEditableActivity = currentAppointment
            Dim editor As EmbeddableEditorBase = dayViewControl.EditorInfoProvider.GetEditor(appt)
            ' The existing element is looked up by the editor's element type and by the
            ' appointment, so only an element of the right type for this appointment is reused.
            Dim existingElement As EmbeddableUIElementBase = TryCast(UIElement.ExtractExistingElement(existingChildElements, editor.GetEmbeddableElementType(), True, currentAppointment), EmbeddableUIElementBase)
            Dim dateTimeEditLogic As Boolean = dayViewControl.ShouldIncludeEditElements(appt)
            Dim element As EmbeddableUIElementBase = dayViewControl.EditorInfoProvider.GetEditor(appt).GetEmbeddableElement(Me, dayViewControl.EmbeddableEditorOwner, currentAppointment, dateTimeEditLogic, False, False, False, existingElement)

            Dim margin As Integer = 2

            ' Text area: start from the content area, move right by LEFT_MARGIN and down by 2. The
            ' height is shrunk by the same 2, so the bottom edge stays where it was.
            Dim elemRect As Rectangle = remainingRect

            elemRect.X += LEFT_MARGIN
            elemRect.Width -= LEFT_MARGIN
            elemRect.Y += margin
            elemRect.Height -= margin

            ' When a symbol is present, the text starts after it plus the 2-pixel gap. For
            ' example, a 16-pixel symbol moves the text 18 pixels further right and makes it 18
            ' pixels narrower.
            If symbolElement IsNot Nothing Then
                elemRect.X = elemRect.X + (symbolElement.Rect.Width + margin)
                elemRect.Width = elemRect.Width - (symbolElement.Rect.Width + margin)
            End If

            Dim appearance As AppearanceData = Nothing
            Dim requestedProps As AppearancePropFlags = AppearancePropFlags.ImageHAlign Or AppearancePropFlags.ImageVAlign Or AppearancePropFlags.Image
            ' Only the image and its alignment are requested, resolved through the override below
            ' so that appointment-specific appearances apply.
            Me.InitAppearance(appearance, requestedProps)

            ' Add the image element
            '
            If (appearance.Image IsNot Nothing AndAlso TypeOf (appearance.Image) Is System.Drawing.Image) Then
                Dim img As System.Drawing.Image = TryCast(appearance.Image, System.Drawing.Image)
                Dim imgElement As ImageUIElement = New ImageUIElement(Me, img)
                ' The image is clipped to the text area in each dimension. A 32x32 image in a
                ' 100x20 area gets a 32x20 rectangle.
                Dim imgSize As Size = New Size(System.Math.Min(img.Width, elemRect.Width), System.Math.Min(img.Height, elemRect.Height))
                Dim imgRect As Rectangle = UltraMonthViewSingleBase.GetAlignedRectangle(imgSize, AppearanceData.ContentAlignmentFromHVAlign(appearance.ImageHAlign, appearance.ImageVAlign), elemRect)

                ' Right- and bottom-aligned images are pulled 2 pixels in from the edge they align
                ' to.
                If appearance.ImageHAlign = HAlign.Right Then
                    imgRect.X -= margin
                End If

                If appearance.ImageVAlign = VAlign.Bottom Then
                    imgRect.Y -= margin
                End If

                imgElement.Rect = imgRect

                ' A centered image overlaps the text, so the text area is unchanged. Otherwise the
                ' text width loses the image width, and for left alignment, or the enum's zero
                ' value, the text also starts after the image.
                If Not appearance.ImageHAlign = HAlign.Center Then
                    elemRect.Width -= imgRect.Width

                    If appearance.ImageHAlign = HAlign.Left OrElse CInt(appearance.ImageHAlign) = 0 Then
                        elemRect.X += imgRect.Width
                    End If
                End If

                Me.ChildElements.Add(imgElement)
            End If


            ' Set the rect of the text element
            '
            element.Rect = elemRect
            ' Kept so the display text and its rectangle can be read later without walking the
            ' child elements.
            lastApptTextElement = element
            Me.ChildElements.Add(element)
        End Sub

        ''' <summary>
        ''' Children are clipped to this element, so text or images that overflow the box are cut
        ''' off.
        ''' </summary>
        Protected Overrides ReadOnly Property ClipChildren() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Solid
            End Get
        End Property

        Public Overrides ReadOnly Property BorderSides() As Border3DSide
            Get
                Return Border3DSide.All
            End Get
        End Property

        ''' <summary>
        ''' The day view resolves the appointment's own appearance first. The base call then fills
        ''' in only the properties still requested.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            DayView.ResolveAppointmentAppearance(Appointment, appearance, requestedProps)
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub


        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            Dim dayViewControl As UltraDayView = DayView
            Dim borderRect As Rectangle = Me.RectInsideBorders

            ' A separator line is drawn two pixels left of the color-bar width, from the top to
            ' the bottom of the content area.
            Dim pen As Pen = drawParams.GetPen(DrawCache.PenType.Solid, drawParams.AppearanceData.BorderColor)

            drawParams.Graphics.DrawLine(pen, New Point(borderRect.Left + TimeSlotUIElement.COLOR_BAR_WIDTH - 2, borderRect.Top), New Point(borderRect.Left + TimeSlotUIElement.COLOR_BAR_WIDTH - 2, borderRect.Bottom))


            Dim barRect As Rectangle = borderRect

            barRect.Width = TimeSlotUIElement.COLOR_BAR_WIDTH - 2

            ' The whole bar is first painted with the idle color, starting one pixel lower. The
            ' appointment's color is then painted over only the part that matches its visible
            ' time.
            Dim drawRect As Rectangle = barRect
            drawRect.Y += 1
            drawRect.Height -= 1
            Dim brush As SolidBrush = drawParams.CreateSolidBrush(dayViewControl.IdleTimeBarColor)
            drawParams.Graphics.FillRectangle(brush, drawRect)
            brush.Dispose()

            Dim slotMinutes As Integer = 0
            Dim apptMinutes As Integer = 0

            GetVisibleApptAndSlotMinutes(slotMinutes, apptMinutes)

            ' Zero visible minutes, for example a zero-length appointment: a small triangle 6
            ' pixels tall is drawn at the top of the bar in the bar color with a dark outline, and
            ' no bar is filled.
            If apptMinutes = 0 Then

                Dim tri(2) As Point
                tri(0) = New Point(barRect.X - 1, barRect.Y)
                tri(1) = New Point(barRect.Right, barRect.Y)
                tri(2) = New Point(barRect.Right, barRect.Y + 6)

                Dim brush1 As SolidBrush = drawParams.CreateSolidBrush(Appointment.BarColor)

                Dim pen1 As Pen = drawParams.GetPen(DrawCache.PenType.ControlDarkDark, SystemColors.ControlDarkDark)


                drawParams.Graphics.FillPolygon(brush1, tri)

                drawParams.Graphics.DrawPolygon(pen1, tri)
                brush1.Dispose()

                Return
            End If

            ' When the appointment covers its slots exactly, the full-height bar is painted.
            ' Otherwise the bar is scaled to the covered fraction and placed at the start time's
            ' offset within the first slot.
            If apptMinutes <> slotMinutes Then
                Dim apptPortion As Single = 0

                If apptMinutes > slotMinutes Then
                    apptPortion = 1
                Else
                    apptPortion = CType(apptMinutes, Single) / CType(slotMinutes, Single)
                End If

                Dim yOffset As Integer = Me.GetPixelOffsetIntoTimeSlot()

                barRect.Y += yOffset

                ' Height of all covered slots in pixels. Example: 2 slots of 30 minutes with
                ' TimeSlotHeight 20 gives slotMinutes 60 and slotHeight 40. A 45-minute
                ' appointment then gives a portion of 0.75 and a bar height of 30.
                Dim slotHeight As Integer = (slotMinutes \ CInt(dayViewControl.TimeSlotInterval)) * dayViewControl.TimeSlotHeight

                Dim apptHeight As Integer = CType(Math.Round(slotHeight * apptPortion), Integer)

                ' The bar height never exceeds the content area. If the bar would run past the
                ' bottom, it is moved up against the bottom edge and then adjusted by the offset
                ' again.
                barRect.Height = Math.Min(borderRect.Height, apptHeight)

                If barRect.Y + barRect.Height > borderRect.Bottom Then
                    barRect.Y = borderRect.Bottom - barRect.Height
                    barRect.Y += yOffset
                    barRect.Height -= yOffset
                End If
            End If

            Dim barBrush As SolidBrush = drawParams.CreateSolidBrush(Appointment.BarColor)
            drawParams.Graphics.FillRectangle(barBrush, barRect)
            barBrush.Dispose()
        End Sub

        ''' <summary>
        ''' Returns, through the ByRef parameters, the appointment's minutes on the parent's date
        ''' and the total minutes of the time slots it spans there. The start is clamped up to the
        ''' first slot's start and the end down to the last slot's end.
        ''' </summary>
        Private Sub GetVisibleApptAndSlotMinutes(ByRef slotMinutes As Integer, ByRef apptMinutes As Integer)
            Dim dayViewControl As UltraDayView = DayView
            Dim currentAppointment As Appointment = Me.Appointment

            Dim visibleDay As Date
            Dim apptStartDate As Date
            Dim apptEndDate As Date

            visibleDay = DirectCast(Me.Parent.GetContext(GetType(Date)), Date)
            Dim firstSlotIndex As Integer = dayViewControl.GetStartingTimeSlotIndexForAppointmentOnDate(currentAppointment, visibleDay)
            Dim lastSlotIndex As Integer = dayViewControl.GetEndingTimeSlotIndexForAppointmentOnDate(currentAppointment, visibleDay)

            apptStartDate = dayViewControl.GetStartingDateTimeForAppointmentOnDay(currentAppointment, visibleDay)

            If apptStartDate < dayViewControl.TimeSlots(firstSlotIndex).GetStartDateTimeOnDate(visibleDay) Then
                apptStartDate = dayViewControl.TimeSlots(firstSlotIndex).GetStartDateTimeOnDate(visibleDay)
            End If

            apptEndDate = dayViewControl.GetEndingDateTimeForAppointmentOnDay(currentAppointment, visibleDay)

            If apptEndDate > dayViewControl.TimeSlots(lastSlotIndex).GetEndDateTimeOnDate(visibleDay) Then
                ' When clamped, the end is placed one minute after the value GetEndDateTimeOnDate
                ' returns for the last slot.
                apptEndDate = dayViewControl.TimeSlots(lastSlotIndex).GetEndDateTimeOnDate(visibleDay).AddMinutes(1)
            End If

            Dim duration As TimeSpan
            duration = apptEndDate - apptStartDate
            apptMinutes = CType(duration.TotalMinutes, Integer)
            ' Slot minutes are the slot count times the interval. For example, slots 4 through 6
            ' at 15 minutes give 3 * 15 = 45.
            slotMinutes = (lastSlotIndex - firstSlotIndex + 1) * CType(dayViewControl.TimeSlotInterval, Integer)
        End Sub

        ''' <summary>
        ''' Pixel distance from the top of the appointment's starting slot to its start time.
        ''' Example: a start of 9:10 in a 9:00 slot with a 30-minute interval and a height of 20
        ''' gives 10/30*20 ≈ 6.67, which converts to 7.
        ''' </summary>
        Private Function GetPixelOffsetIntoTimeSlot() As Integer
            Dim dayViewControl As UltraDayView = DayView
            Dim currentAppointment As Appointment = Me.Appointment

            Dim tsIndex As Integer = dayViewControl.TimeSlots.GetTimeSlotFromTime(currentAppointment.StartDateTime), offsetTime As DateTime = New DateTime(currentAppointment.StartDateTime.Year, currentAppointment.StartDateTime.Month, currentAppointment.StartDateTime.Day, dayViewControl.TimeSlots(tsIndex).StartTime.Hour, dayViewControl.TimeSlots(tsIndex).StartTime.Minute, 0)
            Dim timeDiff As TimeSpan = New TimeSpan(0)

            ' On any later day of a multi-day appointment, the offset stays zero, so the bar
            ' starts at the top of the first slot.
            If currentAppointment.StartDateTime.Date = CType(Me.Parent.GetContext(GetType(Date)), Date) Then
                timeDiff = currentAppointment.StartDateTime - offsetTime
            End If

            Dim minutesPercent As Single = CType(timeDiff.TotalMinutes, Single) / CType(dayViewControl.TimeSlotInterval, Single)

            Return CType(minutesPercent * dayViewControl.TimeSlotHeight, Integer)
        End Function

        ''' <summary>
        ''' Hit-tests 8-pixel bands centered on the top and bottom edges, not counting the color
        ''' bar. For borderRect Y=100 and Height=60, the top band covers Y 96-103 and the bottom
        ''' band covers Y 156-163. A locked or missing appointment returns False and leaves the
        ''' ByRef flag unchanged.
        ''' </summary>
        Private Function PointInAdjustableArea(ByVal mouseLoc As Point, ByRef pointInLowerAdjustableArea As Boolean) As Boolean
            If Me.Appointment Is Nothing OrElse Me.Appointment.LockedResolved Then
                Return False
            End If

            Dim borderRect As Rectangle = Me.RectInsideBorders
            Dim topRect As Rectangle = borderRect
            Dim bottomRect As Rectangle

            ' Adjust for width of the color time bar
            '
            topRect.X += TimeSlotUIElement.COLOR_BAR_WIDTH
            topRect.Width -= TimeSlotUIElement.COLOR_BAR_WIDTH

            topRect.Offset(0, -4)
            topRect.Height = 8

            bottomRect = borderRect

            ' Adjust for width of the color time bar
            '
            bottomRect.X += TimeSlotUIElement.COLOR_BAR_WIDTH
            bottomRect.Width -= TimeSlotUIElement.COLOR_BAR_WIDTH

            bottomRect.Offset(0, bottomRect.Height - 4)
            bottomRect.Height = 8

            ' The lower flag is set from the bottom band only. A point in the top band returns
            ' True with this flag False, which marks a resize from the top.
            pointInLowerAdjustableArea = bottomRect.Contains(mouseLoc)

            Return topRect.Contains(mouseLoc) OrElse bottomRect.Contains(mouseLoc)
        End Function

        Protected Overrides Sub OnMouseEnter()
            MyBase.OnMouseEnter()

            Dim dayViewControl As UltraDayView = DayView

            ' The tooltip is shown only when the text is cut off, and not while a resize drag is
            ' running.
            If Not Me.AppointmentTextFits AndAlso Not dayViewControl.AppointmentResizeData.Resizing Then
                dayViewControl.DisplayAppointmentToolTip(Appointment, Me.appointmentTextRect)
            End If
        End Sub

        Protected Overrides Sub OnMouseLeave()
            MyBase.OnMouseLeave()

            If Not Me.AppointmentTextFits Then
                DayView.HideAppointmentToolTip()
            End If
        End Sub


        ''' <summary>
        ''' Records the button of the most recent press, so OnDoubleClick can ignore double clicks
        ''' made with other buttons.
        ''' </summary>
        Private lastMouseDownButton As MouseButtons = 0

        Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
            MyBase.OnDoubleClick(adjustableArea)

            Dim dayViewControl As UltraDayView = DayView

            ' Any in-place edit is ended before the dialog opens, so the dialog and the inline
            ' editor are not both editing the appointment.
            If dayViewControl.AutoAppointmentDialog AndAlso Me.lastMouseDownButton = MouseButtons.Left Then
                dayViewControl.InPlaceApptEditManager.EndCurrentEdit(True)
                dayViewControl.CalendarInfo.DisplayAppointmentDialog(Appointment)
            End If
        End Sub

        ''' <summary>
        ''' Set on each mouse down and read by SelectableItem to decide between resizing and
        ''' selecting the appointment.
        ''' </summary>
        Private operationIsResize As Boolean = False
        Private resizingFromBottom As Boolean = False
        Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            ' Both flags are set before the base handler runs, so anything it triggers during this
            ' press sees the current press's values.
            operationIsResize = Me.PointInAdjustableArea(New Point(e.X, e.Y), resizingFromBottom)

            Dim handled As Boolean = MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
            Me.lastMouseDownButton = e.Button
            Return handled
        End Function

        Public Overloads Overrides ReadOnly Property Cursor() As Cursor
            Get
                If Me.Appointment.LockedResolved Then
                    Return MyBase.Cursor
                End If

                ' The screen cursor position is converted to control coordinates to match the
                ' hit-test rectangles.
                Dim mouseLoc As Point = Me.DayView.PointToClient(System.Windows.Forms.Cursor.Position)
                Dim inLowerRegion As Boolean = False

                If Me.PointInAdjustableArea(mouseLoc, inLowerRegion) Then
                    Return Cursors.SizeNS
                ElseIf Me.PointInColorBar(mouseLoc) Then
                    Return Cursors.SizeAll
                Else
                    Return MyBase.Cursor
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
            Get
                ' For a resize, the slot nearest a point 3 pixels inside the dragged corner is
                ' found, the control's resize state is started from that slot, and a resizing
                ' time-slot selection is returned in place of the appointment.
                If operationIsResize Then
                    Dim dayViewControl As UltraDayView = DayView

                    Dim borderRect As Rectangle = Me.RectInsideBorders
                    Dim timeSlot As TimeSlotUIElement

                    If resizingFromBottom Then
                        timeSlot = dayViewControl.TimeSlotNearestPoint(New Point(borderRect.X + 3, borderRect.Bottom - 3), True)
                    Else
                        timeSlot = dayViewControl.TimeSlotNearestPoint(New Point(borderRect.X + 3, borderRect.Y + 3), True)
                    End If

                    ' With no slot near the edge, nothing is returned, and no resize is started.
                    If timeSlot Is Nothing Then
                        Return Nothing
                    End If

                    dayViewControl.AppointmentResizeData.StartResize(resizingFromBottom, Me.Appointment, timeSlot.OverallPosition)

                    Dim dayElement As DayUIElement = TryCast(Me.GetAncestor(GetType(DayUIElement)), DayUIElement)
                    ' The owning day is passed along when the element sits under a DayUIElement.
                    ' Otherwise it is Nothing.
                    Dim resizeDay As VisibleDay = If(dayElement Is Nothing, Nothing, dayElement.VisibleDay)
                    Return New SelectableTimeSlot(dayViewControl, timeSlot.StartDateTime, timeSlot.EndDateTime, SelectableTimeSlotType.AppointmentResizing, timeSlot.OverallPosition, Me.Appointment.Owner, resizeDay)
                Else
                    Return Me.Appointment
                End If
            End Get
        End Property

        Friend ReadOnly Property DayView() As UltraDayView
            Get
                Return CType(Me.Control, UltraDayView)
            End Get
        End Property

        Friend Property Appointment() As Appointment
            Get
                Return CType(MyBase.PrimaryContext, Appointment)
            End Get
            Set(ByVal value As Appointment)
                MyBase.PrimaryContext = value
            End Set
        End Property

        ''' <summary>
        ''' Measures lazily: the first read after a layout measures the current text against the
        ''' text element's rectangle. Later reads return the cached result until
        ''' PositionChildElements clears the flag.
        ''' </summary>
        Friend ReadOnly Property AppointmentTextFits() As Boolean
            Get
                If Me.wasTextMeasured = False Then
                    Me.MeasureAppointmentText(Me.GetAppointmentDisplayText(), Me.GetAppointmentTextRect())
                End If

                Return textFits
            End Get
        End Property

        Friend ReadOnly Property InPlaceEditorBounds() As Rectangle
            Get
                Dim location As Point = Me.InPlaceEditorLocation
                Dim size As Size = Me.InPlaceEditorSize

                Return New Rectangle(location.X, location.Y, size.Width, size.Height)
            End Get
        End Property

        Friend ReadOnly Property InPlaceEditorLocation() As Point
            Get
                Dim borderRect As Rectangle = Me.RectInsideBorders

                ' Starts at the same LEFT_MARGIN offset as the laid-out text, one pixel down. The
                ' size below removes the same amounts, so the editor ends at the right and bottom
                ' of the content area.
                Return New Point(borderRect.Left + TimeSlotUIElement.COLOR_BAR_WIDTH + 2, borderRect.Y + 1)
            End Get
        End Property

        Friend ReadOnly Property InPlaceEditorSize() As Size
            Get
                Dim borderRect As Rectangle = Me.RectInsideBorders
                Dim width As Integer = borderRect.Width - (TimeSlotUIElement.COLOR_BAR_WIDTH + 2)
                Dim height As Integer = borderRect.Height - 1

                Return New Size(width, height)
            End Get
        End Property

        ''' <summary>
        ''' Body and color bar split the content area at LEFT_MARGIN. A point lies in at most one of
        ''' the two, and together they cover the whole content area.
        ''' </summary>
        Friend Function PointInBodyArea(ByVal point As Point) As Boolean
            Dim borderRect As Rectangle = Me.RectInsideBorders
            borderRect.X += LEFT_MARGIN
            borderRect.Width -= LEFT_MARGIN

            Return borderRect.Contains(point)
        End Function

        Friend Function PointInColorBar(ByVal point As Point) As Boolean
            Dim colorBarRect As Rectangle = Me.RectInsideBorders

            colorBarRect.Width = LEFT_MARGIN

            Return colorBarRect.Contains(point)
        End Function

        Private appointmentTextRect As Rectangle
        Private textFits As Boolean = False

#Region "Get the IEditorDisplayText & Measure the apppointment text"

        ''' <summary>
        ''' Reads the text element's value through its owner. With a data filter, the value is
        ''' converted owner-to-editor and then editor-to-display. Otherwise the editor's own text
        ''' conversion is used. Before any layout, this returns an empty string.
        ''' </summary>
        Private Function GetAppointmentDisplayText() As String
            Dim element As EmbeddableUIElementBase = lastApptTextElement

            If element Is Nothing Then
                Return String.Empty
            End If

            Dim value As Object = element.Owner.GetValue(element.OwnerContext)
            Dim displayText As String = String.Empty

            If element.Editor.DataFilter IsNot Nothing Then
                value = element.Editor.GetDataFilteredDestinationValue(value, ConversionDirection.OwnerToEditor, element.Owner, element.OwnerContext)

                displayText = DirectCast(element.Editor.GetDataFilteredDestinationValue(value, ConversionDirection.EditorToDisplay, element.Owner, element.OwnerContext), String)
            Else
                displayText = element.Editor.DataValueToText(value, element.Owner, element.OwnerContext)
            End If

            Return displayText
        End Function

        ''' <summary>
        ''' An empty rectangle is returned until a text element has been positioned.
        ''' </summary>
        Private Function GetAppointmentTextRect() As Rectangle
            If lastApptTextElement IsNot Nothing Then
                Return lastApptTextElement.Rect
            End If

            Return Rectangle.Empty
        End Function

        Private lastApptTextElement As EmbeddableUIElementBase = Nothing
        Private wasTextMeasured As Boolean = False

#End Region

    End Class

End Namespace
