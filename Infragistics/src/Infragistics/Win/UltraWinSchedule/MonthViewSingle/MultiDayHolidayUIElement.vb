' Draws a holiday that spans several days as one segment in the month view, with an optional image
' and the holiday's name laid out inside borders that stay open at the ends the segment doesn't
' hold. Appearance is resolved by the control, both for painting and when placing the image and
' text children in PositionChildElements. Per-day accessible objects are kept in an array sized by
' daysSpanned and indexed by counting only visible weekdays; the nested class exposes one day's
' piece of the holiday.
Imports System.ComponentModel

Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle

#Region "MultiDayHolidayUIElement Class"


    ''' <summary>
    ''' One segment of a multi-day holiday bar, with the holiday as its primary context. Unlike
    ''' appointments it has no draggable edges.
    ''' </summary>
    Public Class MultiDayHolidayUIElement
        Inherits UIElement

        ' This is a member variable and not a property since at certain points in time the 
        ' UIElement tree may have this element in it multiple timesm each with a different
        ' date. This is ideally suited for elements holding membervariables rather than a 
        ' context, where the context is shared by all instances of this element (this is 
        ' particularly true if the element is uses VerifyCache where it will not store the
        ' result unless the context returns something other than SharedResultValue)
        '
        Friend startDate As Date

        ''' <summary>
        ''' When False, the left border is not drawn; HasEndDate plays the same role for the right
        ''' border.
        ''' </summary>
        Private _hasStartDate As Boolean = False

        Private _hasEndDate As Boolean = False

        ''' <summary>
        ''' Sets the length of the accessible-object array. If it is 0 the array has no slots, and
        ''' any index into it throws.
        ''' </summary>
        Friend daysSpanned As Integer = 0

        ''' <summary>
        ''' Has one slot per visible day of this segment; it is built lazily and dropped by
        ''' ResetPartialMultiDayHolidayAccessibleObjects.
        ''' </summary>
        Private partialMultiDayHolidayAccessibleObjects As AccessibleObject() = Nothing

        Public Sub New(ByVal parent As UIElement, ByVal holiday As Holiday, ByVal hasStartDate As Boolean, ByVal hasEndDate As Boolean)
            MyBase.New(parent)

            Me.Initialize(holiday, hasStartDate, hasEndDate)
        End Sub

        ''' <summary>
        ''' Can be called again to reuse this element for another holiday or another pair of end
        ''' flags.
        ''' </summary>
        Public Sub Initialize(ByVal holiday As Holiday, ByVal hasStartDate As Boolean, ByVal hasEndDate As Boolean)
            Me.PrimaryContext = holiday

            Me._hasStartDate = hasStartDate
            Me._hasEndDate = hasEndDate
        End Sub

        Public ReadOnly Property Holiday() As Holiday
            Get
                Return CType(Me.PrimaryContext, Holiday)
            End Get
        End Property

        Public Property HasStartDate() As Boolean
            Get
                Return Me._hasStartDate
            End Get
            Set(ByVal value As Boolean)
                Me._hasStartDate = value
            End Set
        End Property

        Public Property HasEndDate() As Boolean
            Get
                Return Me._hasEndDate
            End Get
            Set(ByVal value As Boolean)
                Me._hasEndDate = value
            End Set
        End Property


        ''' <summary>
        ''' Returns the holiday, so selecting this segment selects the holiday itself.
        ''' </summary>
        Public Overrides ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
            Get
                Return Me.Holiday
            End Get
        End Property


        ' side relative to the elemtn's rectangle
        Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
            Get
                ' Starts from all sides and removes the open ends. For example, with HasStartDate
                ' True and HasEndDate False the right border is dropped, so the bar reads as
                ' continuing onto the next row.
                Dim result As Border3DSide = CType(0, Border3DSide)

                ' draw all sides
                result = Border3DSide.Left _
                    Or Border3DSide.Top _
                    Or Border3DSide.Bottom _
                    Or Border3DSide.Right _
                    Or Border3DSide.Middle

                If Not Me.HasStartDate Then
                    result = result And Not Border3DSide.Left
                End If


                If Not Me.HasEndDate Then
                    result = result And Not Border3DSide.Right
                End If

                Return result
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Solid
            End Get
        End Property

        Protected Overrides ReadOnly Property ClipChildren() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The old children are detached and not reused: AddChildUIElements builds the image and
        ''' text children anew on every layout.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            ' save the old child elments before clearing them
            '
            Dim oldElements As UIElementsCollection = MyBase.childElementsCollection

            If Not MyBase.childElementsCollection Is Nothing Then
                MyBase.childElementsCollection = Nothing
            End If

            AddChildUIElements()
        End Sub

        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)

            Dim scheduleControl As UltraMonthViewSingleBase = CType(Me.Control, UltraMonthViewSingleBase)

            scheduleControl.ResolveHolidayAppearance(Me.Holiday, appearance, requestedProps)

        End Sub

        ''' <summary>
        ''' Resolves the full render appearance once, then uses its image, image alignment and font
        ''' to lay out the children.
        ''' </summary>
        Private Sub AddChildUIElements()


            Dim scheduleControl As UltraMonthViewSingleBase = CType(Me.Control, UltraMonthViewSingleBase)

            Dim clientAppearance As AppearanceData = New AppearanceData()
            Dim requestedprops As AppearancePropFlags = 0L
            requestedprops = AppearancePropFlags.AllRender

            scheduleControl.ResolveHolidayAppearance(Me.Holiday, clientAppearance, requestedprops)

            ' Add image element if the holiday has image data
            '
            Dim imageElement As ImageUIElement = Nothing
            Dim holidayImage As Image = Nothing

            ' An image child is added only when the appearance sets an image and that image is not
            ' Nothing; the control then positions it by the combined horizontal and vertical
            ' alignment.
            If clientAppearance.HasPropertyBeenSet(AppearancePropFlags.Image) Then

                holidayImage = CType(clientAppearance.Image, Image)

                If holidayImage IsNot Nothing Then
                    imageElement = New ImageUIElement(Me, holidayImage)

                    Me.ChildElements.Add(imageElement)

                    scheduleControl.AlignImageUIElement(imageElement, scheduleControl.ConvertHAlignVAlignToContentAlignment(clientAppearance.ImageHAlign, clientAppearance.ImageVAlign))
                End If
            End If

            Dim displayFont As Font = scheduleControl.Font
            Dim fontHolidayCreatedLocally As Font = Nothing
            Dim insideRect As Rectangle

            ' A font created from the appearance belongs to this method and is disposed at the
            ' end; when no font data is set, the control's own font is kept and never disposed
            ' here.
            If clientAppearance.HasFontData Then
                fontHolidayCreatedLocally = clientAppearance.CreateFont(displayFont)
                If fontHolidayCreatedLocally IsNot Nothing Then
                    displayFont = fontHolidayCreatedLocally
                End If
            End If

            ' Only the first line of the holiday name is shown, so a name with line breaks still
            ' fits one row.
            Dim textElement As TextUIElement = New TextUIElement(Me, UltraScheduleControlBase.GetFirstLineOfString(Me.Holiday.Name))

            If (scheduleControl.MeasureString(Me.Holiday.Name, Me.Holiday).Width >= Me.Rect.Width() - scheduleControl.HolidayPadding * 2) Then
                clientAppearance.TextHAlign = HAlign.Left
            End If

            ' Without an image the text fills the inner rect. With a left-aligned image it moves
            ' right and narrows; for example, an inner left of 4, width 100 and a 16-pixel image
            ' give left 20 and width 84. A right-aligned image only narrows it, and other
            ' alignments leave the text unchanged.
            If (imageElement Is Nothing) Then
                textElement.Rect = Me.RectInsideBorders
            Else

                insideRect = Me.RectInsideBorders
                Dim left As Integer = insideRect.Left
                Dim top As Integer = insideRect.Top
                Dim width As Integer = insideRect.Width
                Dim height As Integer = insideRect.Height

                Select Case clientAppearance.ImageHAlign

                    Case HAlign.Left
                        left += imageElement.Rect.Width
                        width -= imageElement.Rect.Width
                    Case HAlign.Right
                        width -= imageElement.Rect.Width
                End Select

                textElement.Rect = New Rectangle(left, top, width, height)

            End If

            Me.ChildElements.Add(textElement)

            ' The locally created font is disposed only after every child has been built.
            If fontHolidayCreatedLocally IsNot Nothing Then
                fontHolidayCreatedLocally.Dispose()
            End If
        End Sub

        Friend Sub ResetPartialMultiDayHolidayAccessibleObjects()
            Me.partialMultiDayHolidayAccessibleObjects = Nothing
        End Sub

        ''' <summary>
        ''' The slot index is the number of days from the segment start to this day, minus the
        ''' hidden weekdays in between. For example, from a Saturday start to a Tuesday, with Sunday
        ''' hidden, there are 3 days and 1 hidden one, giving index 2. Each call creates and stores
        ''' a fresh object.
        ''' </summary>
        Friend Function GetPartialMultiDayHolidayAccessibleObject(ByVal dayUIElement As DayUIElement) As AccessibleObject
            If Me.partialMultiDayHolidayAccessibleObjects Is Nothing Then
                Me.partialMultiDayHolidayAccessibleObjects = New AccessibleObject(Me.daysSpanned - 1) {}
            End If

            Dim startDate As Date = UltraCalendarInfo.RemoveTime(Me.startDate)
            Dim currentDate As Date = UltraCalendarInfo.RemoveTime(dayUIElement.Date)
            Dim monthView As UltraMonthViewSingle = TryCast(Me.Control, UltraMonthViewSingle)

            Dim calendarInfo As UltraCalendarInfo = CType(Me.Control, UltraMonthViewSingleBase).CalendarInfo

            Dim difference As TimeSpan = currentDate.Subtract(startDate)

            Dim days As Integer = difference.Days
            Dim daysNotVisible As Integer = 0
            Dim i As Integer

            For i = 0 To days - 1
                Dim start As Date = Me.startDate.AddDays(i)
                Dim dayOfWeekInfo As DayOfWeek = calendarInfo.DaysOfWeek(start.DayOfWeek)

                ' Increase if not visible
                If Not dayOfWeekInfo.Visible Then
                    daysNotVisible += 1
                End If
            Next i

            Dim indexOfDate As Integer = days - daysNotVisible

            ' Month view lets the control create the accessible object from this element and the
            ' day; other controls use the nested wrapper.
            If monthView IsNot Nothing Then
                Me.partialMultiDayHolidayAccessibleObjects(indexOfDate) = _
                    monthView.CreateAccessibilityInstance(New Object() {Me, dayUIElement})
            Else
                Me.partialMultiDayHolidayAccessibleObjects(indexOfDate) = _
                    (New MultiDayHolidayUIElement.PartialMultiDayHolidayAccessibleObject(Me, dayUIElement)).AccessibleObject
            End If

            Return Me.partialMultiDayHolidayAccessibleObjects(indexOfDate)
        End Function

        ''' <summary>
        ''' Accessible view of the part of a multi-day holiday that falls in one day cell; it
        ''' reports no children, because holidays have no in-place editor.
        ''' </summary>
        Public Class PartialMultiDayHolidayAccessibleObject
            Inherits Infragistics.Win.AccessibleObjectWrapper

            ' The multiDayHolidayUIElement the current element is associated with
            '
            Private holidayElement As MultiDayHolidayUIElement

            ' The dayUIElement the element belongs
            '
            Private dayElement As DayUIElement = Nothing


            Public Sub New(ByVal multiDayHolidayUIElement As MultiDayHolidayUIElement, ByVal dayUIElement As DayUIElement)
                If multiDayHolidayUIElement Is Nothing Then
                    Throw New ArgumentNullException("multiDayHolidayUIElement")
                End If

                If dayUIElement Is Nothing Then
                    Throw New ArgumentNullException("dayUIElement")
                End If

                Me.holidayElement = multiDayHolidayUIElement
                Me.dayElement = dayUIElement
            End Sub

            ''' <summary>
            ''' Uses the clip rect of the whole element converted to screen coordinates; it is empty
            ''' when the control has no handle, which State reports as Offscreen.
            ''' </summary>
            Public Overrides ReadOnly Property Bounds() As System.Drawing.Rectangle
                Get
                    Dim ownerControl As Control = Me.holidayElement.Control
                    If ownerControl Is Nothing OrElse Not ownerControl.IsHandleCreated Then
                        Return Rectangle.Empty
                    End If

                    Return ownerControl.RectangleToScreen(Me.holidayElement.ClipRect)
                End Get
            End Property

            Public Overrides Function GetChild(ByVal index As Integer) As System.Windows.Forms.AccessibleObject
                Return Nothing
            End Function

            Public Overrides Function GetChildCount() As Integer
                Return 0
            End Function

            Protected Overrides Function GetMarshallingControl() As System.Windows.Forms.Control
                Return Me.holidayElement.Control
            End Function

            Public Overrides Function GetSelected() As System.Windows.Forms.AccessibleObject
                If (Me.State And System.Windows.Forms.AccessibleStates.Selected) <> AccessibleStates.Selected Then
                    Return Nothing
                End If

                Return Me.AccessibleObject
            End Function

            ''' <summary>
            ''' An explicitly set name takes priority. Otherwise the name is built from the holiday
            ''' name and its start and end as long date strings only, with no times, since the
            ''' holiday carries only dates here.
            ''' </summary>
            Public Overrides Property Name() As String
                Get
                    Dim baseName As String = MyBase.Name
                    If baseName IsNot Nothing AndAlso baseName.Length > 0 Then
                        Return baseName
                    End If

                    Dim builder As New Text.StringBuilder()

                    builder.Append("Holiday: ")
                    builder.Append(Me.holidayElement.Holiday.Name)
                    builder.Append(System.Environment.NewLine)

                    builder.Append("From ")
                    builder.Append(Me.holidayElement.Holiday.StartDate.ToLongDateString)
                    builder.Append(" to ")
                    builder.Append(Me.holidayElement.Holiday.EndDate.ToLongDateString)

                    Return builder.ToString
                End Get
                Set(ByVal value As String)
                    MyBase.Name = value
                End Set
            End Property

            ''' <summary>
            ''' The day element handles navigation among its activities first, and the base class
            ''' handles anything it does not answer.
            ''' </summary>
            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As System.Windows.Forms.AccessibleObject
                Dim result As AccessibleObject = Me.dayElement.NavigateActivities(Me.holidayElement, navdir)
                If (result IsNot Nothing) Then
                    Return result
                End If

                Return MyBase.Navigate(navdir)
            End Function

            Public Overrides ReadOnly Property Parent() As System.Windows.Forms.AccessibleObject
                Get
                    Return Me.dayElement.AccessibilityInstance
                End Get
            End Property

            Public Overrides ReadOnly Property Role() As System.Windows.Forms.AccessibleRole
                Get
                    Return AccessibleRole.Text
                End Get
            End Property

            ''' <summary>
            ''' A missing control yields no states, and a disabled one yields only Unavailable. A
            ''' hidden control or holiday yields Invisible; otherwise the piece is Selectable, plus
            ''' Selected when that applies, but never Focusable. Offscreen is added whenever Bounds
            ''' is empty.
            ''' </summary>
            Public Overrides ReadOnly Property [State]() As System.Windows.Forms.AccessibleStates
                Get
                    Dim currentHoliday As Holiday = Me.holidayElement.Holiday
                    Dim states As AccessibleStates = 0

                    Dim scheduleControl As UltraMonthViewSingleBase = TryCast(Me.holidayElement.Control, UltraMonthViewSingleBase)

                    If scheduleControl Is Nothing Then
                        Return states
                    End If

                    If Not scheduleControl.Enabled Then
                        states = states Or AccessibleStates.Unavailable
                    Else

                        If (Not scheduleControl.Visible OrElse Not currentHoliday.Visible) Then
                            states = states Or AccessibleStates.Invisible
                        Else
                            states = states Or AccessibleStates.Selectable


                            If currentHoliday.Selected Then
                                states = states Or AccessibleStates.Selected
                            End If

                        End If
                    End If

                    If Me.Bounds.IsEmpty Then
                        states = states Or AccessibleStates.Offscreen
                    End If

                    Return states
                End Get
            End Property


        End Class

    End Class

#End Region ' MultiDayHolidayUIElement Class

End Namespace
