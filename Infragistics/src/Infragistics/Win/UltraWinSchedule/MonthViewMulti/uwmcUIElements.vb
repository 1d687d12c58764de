Imports System
Imports System.ComponentModel
Imports System.Windows.Forms

Imports Infragistics.Win


Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti

    Public Class MonthAreaUIElement
        Inherits UIElement

        Private monthViewMulti As UltraMonthViewMultiBase = Nothing

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)

            ' DirectCast throws InvalidCastException if the hosting control is not an
            ' UltraMonthViewMultiBase. The reference is cached once for the life of the element.
            monthViewMulti = DirectCast(Me.ControlElement.UltraControl, UltraMonthViewMultiBase)
        End Sub

        ''' <summary>
        ''' This element paints no back color or background image of its own.
        ''' </summary>
        Protected Overrides Sub DrawBackColor(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' Do nothing
        End Sub

        Protected Overrides Sub DrawImageBackground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' Do nothing
        End Sub

        Public Overrides ReadOnly Property BorderStyle As UIElementBorderStyle
            Get
                ' A border is drawn only when the control opts into the calendar border style;
                ' otherwise the element has none.
                If Me.monthViewMulti.UseCalendarBorderStyle Then
                    Return Me.monthViewMulti.BorderStyleCalendarResolved
                End If

                Return UIElementBorderStyle.None

            End Get
        End Property

        Protected Overrides Sub PositionChildElements()
            Dim oldElements As UIElementsCollection = Me.ChildElements

            ' Clearing the child elements will result in the month ui elements getting
            ' disposed which will then unregister themselves from the OnControlChange.
            ' This is important because otherwise OnControlChange will keep getting
            ' called everytime Rect property is set on the DayUIElement since it causes
            ' OnControlChange. Since OnControlChange ends up calling DoLayout which
            ' in turn sets the rect of the months causing infinite recursion.
            Me.childElementsCollection = Nothing

            Dim visibleMonths As VisibleMonths = Me.monthViewMulti.VisibleMonths
            Dim sizeInfo As UltraMonthViewMultiBase.MetricInfo = Me.monthViewMulti.MonthSizeInfo
            Dim weekAreaHeight As Integer = sizeInfo.WeekAreaSize.Height
            Dim monthSizeWithoutHeader As Size = sizeInfo.SingleMonthWithoutHeader
            ' The header adds height only. For example, a 150 x 120 month with an 18 pixel week
            ' area becomes 150 x 138.
            Dim monthSizeWithHeader As Size = monthSizeWithoutHeader + New Size(0, weekAreaHeight)
            Dim displayStyle As DayOfWeekDisplayStyle = Me.monthViewMulti.DayOfWeekDisplayStyle
            Dim combinedBorders As Rectangle = Me.RectInsideBorders

            For i As Integer = 0 To visibleMonths.Count - 1
                Dim visibleMonth As VisibleMonth = visibleMonths(i)
                ' A month that is already shown keeps its element. Extraction sets its slot in
                ' oldElements to Nothing, so the same element cannot be taken twice in this pass.
                Dim monthUIElement As MonthUIElement = Me.ExtractMonthElement(visibleMonth.Month, oldElements)

                Dim dirtyElement As Boolean = monthUIElement Is Nothing OrElse monthUIElement.HasStateChanged(visibleMonth)

                If Not dirtyElement Then
                    ' According to the paraemters of this overload, there should be
                    ' a scroll button in this month element.
                    Dim scrollButtonExists As Boolean = Me.monthViewMulti.MonthHeadersVisible _
                        AndAlso Me.monthViewMulti.ScrollButtonsVisible _
                        AndAlso (visibleMonth.Index = 0 OrElse (visibleMonth.Row = 0 AndAlso visibleMonth.Col = Me.monthViewMulti.MonthDimensionsResolved.Width - 1))

                    ' If the parameters say that there should be a scroll button, the check
                    ' if there really is a scroll button and it there is none, then we
                    ' need to re-create the month element.
                    If scrollButtonExists Xor monthUIElement.HasScrollButton Then
                        ' When the expected and actual scroll buttons differ, dirtying the header
                        ' area is enough to rebuild the buttons. Only a month without a header
                        ' area is treated as dirty as a whole.
                        Dim monthHeaderAreaElement As UIElement = monthUIElement.GetDescendant(GetType(MonthHeaderAreaUIElement))
                        If monthHeaderAreaElement Is Nothing Then
                            dirtyElement = True
                        Else
                            monthHeaderAreaElement.DirtyChildElements()
                        End If
                    End If
                End If

                ' An element whose month has scrolled out of the visible range is recycled before
                ' a new element is created. A recycled element is rebound through Reset below.
                If monthUIElement Is Nothing Then
                    monthUIElement = Me.ExtractUnusableElement(visibleMonths, oldElements)
                End If

                If monthUIElement Is Nothing Then
                    monthUIElement = New MonthUIElement(Me, visibleMonth)
                Else
                    monthUIElement.Reset(visibleMonth)
                End If

                Dim monthRect As Rectangle

                ' With AllRows, every month carries its own day-of-week header, so the grid steps
                ' by the with-header height. With FirstRow, only row 0 has the header. Later rows
                ' step by the without-header height and are shifted down once by weekAreaHeight.
                ' For example, with a month height of 120 and a week area height of 18, row 1
                ' starts at 120 + 18 = 138 below the top border.
                If displayStyle = DayOfWeekDisplayStyle.AllRows Then
                    monthRect = New Rectangle(visibleMonth.Col * monthSizeWithHeader.Width + combinedBorders.Left, visibleMonth.Row * monthSizeWithHeader.Height + combinedBorders.Top, monthSizeWithHeader.Width, monthSizeWithHeader.Height)
                ElseIf displayStyle = DayOfWeekDisplayStyle.FirstRow Then
                    If visibleMonth.Row = 0 Then
                        ' The x step uses monthSizeWithoutHeader.Width. This equals the
                        ' with-header width, because the header adds height only.
                        monthRect = New Rectangle(visibleMonth.Col * monthSizeWithoutHeader.Width + combinedBorders.Left, combinedBorders.Top, monthSizeWithHeader.Width, monthSizeWithHeader.Height)
                    Else
                        monthRect = New Rectangle(visibleMonth.Col * monthSizeWithoutHeader.Width + combinedBorders.Left, visibleMonth.Row * monthSizeWithoutHeader.Height + combinedBorders.Top + weekAreaHeight, monthSizeWithoutHeader.Width, monthSizeWithoutHeader.Height)
                    End If
                Else
                    monthRect = New Rectangle(visibleMonth.Col * monthSizeWithoutHeader.Width + combinedBorders.Left, visibleMonth.Row * monthSizeWithoutHeader.Height + combinedBorders.Top, monthSizeWithoutHeader.Width, monthSizeWithoutHeader.Height)
                End If

                ' If this is a dirty element, just set its rect. Otherwise use Offset. That
                ' way Offset will take care of invalidating both the original rect
                ' and the new rect. If the element is not positioned at the same location
                ' setting the rect will take care of the invalidation because an existing
                ' element will invalidate the rect anyways since it will reposition its
                ' child elements and after that the positioning manager will invalidate
                ' its rect.
                '
                If dirtyElement Then
                    monthUIElement.Rect = monthRect
                Else
                    monthUIElement.Offset(monthRect.X - monthUIElement.Rect.X, monthRect.Y - monthUIElement.Rect.Y, True)
                End If

                Me.ChildElements.Add(monthUIElement)
            Next i
        End Sub

        ''' <summary>
        ''' Matches by reference to the same Month object and skips disposed months. An equal month
        ''' held in a different object is not reused.
        ''' </summary>
        Private Function ExtractMonthElement(ByVal month As Month, ByVal oldElements As UIElementsCollection) As MonthUIElement
            For i As Integer = 0 To oldElements.Count - 1
                Dim e As UIElement = oldElements(i)

                If e IsNot Nothing Then
                    Dim m As Month = CType(e.GetContext(GetType(Month)), Month)
                    If m IsNot Nothing AndAlso Not m.Disposed AndAlso month Is m Then
                        oldElements(i) = Nothing
                        Return CType(e, MonthUIElement)
                    End If
                End If
            Next i

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns an old element whose month falls before the first or after the last visible
        ''' month, comparing years first and months only in the boundary years. For example, with
        ''' visible months 11 of year N through 2 of year N+1, month 12 of year N is inside the
        ''' range and is kept, while month 3 of year N+1 is outside and is returned. Returns Nothing
        ''' for an empty list or when no element qualifies.
        ''' </summary>
        Private Function ExtractUnusableElement(ByVal visibleMonths As VisibleMonths, ByVal oldElements As UIElementsCollection) As MonthUIElement
            If visibleMonths Is Nothing OrElse visibleMonths.Count = 0 Then
                Return Nothing
            End If

            Dim firstMonth As Integer = visibleMonths(0).Month.MonthNumber
            Dim firstYear As Integer = visibleMonths(0).Month.Year.YearNumber

            Dim lastMonth As Integer = visibleMonths(visibleMonths.Count - 1).Month.MonthNumber
            Dim lastYear As Integer = visibleMonths(visibleMonths.Count - 1).Month.Year.YearNumber

            For i As Integer = 0 To oldElements.Count - 1
                Dim e As UIElement = oldElements(i)

                If e IsNot Nothing Then
                    Dim m As Month = CType(e.GetContext(GetType(Month)), Month)
                    If m IsNot Nothing AndAlso Not m.Disposed Then
                        Dim currentMonth As Integer = m.MonthNumber
                        Dim currentYear As Integer = m.Year.YearNumber

                        If currentYear < firstYear OrElse currentYear > lastYear OrElse (currentYear = firstYear AndAlso currentMonth < firstMonth) OrElse (currentYear = lastYear AndAlso currentMonth > lastMonth) Then
                            oldElements(i) = Nothing
                            Return CType(e, MonthUIElement)
                        End If
                    End If
                End If
            Next i

            Return Nothing
        End Function

    End Class

    Public Class MonthDayAreaUIElement
        Inherits UIElement

        Private monthViewMulti As UltraMonthViewMultiBase = Nothing

        Friend Shared defaultAppData As AppearanceData
        Shared Sub New()

            MonthDayAreaUIElement.defaultAppData = New AppearanceData()
            ' Created once per type. A transparent back color lets whatever lies beneath show
            ' through the day area.
            MonthDayAreaUIElement.defaultAppData.BackColor = Color.Transparent
        End Sub

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)

            monthViewMulti = DirectCast(Me.ControlElement.UltraControl, UltraMonthViewMultiBase)
        End Sub

        Private ReadOnly Property VisibleMonth As VisibleMonth
            Get
                Return TryCast(GetContext(GetType(VisibleMonth), True), VisibleMonth)
            End Get
        End Property

        Protected Overrides Sub PositionChildElements()
            Dim oldElements As UIElementsCollection = Me.ChildElements

            ' Clearing the child elements will result in the month ui elements getting
            ' disposed which will then unregister themselves from the OnControlChange.
            ' This is important because otherwise OnControlChange will keep getting
            ' called everytime Rect property is set on the DayUIElement since it causes
            ' OnControlChange. Since OnControlChange ends up calling DoLayout which
            ' in turn sets the rect of the months causing infinite recursion.
            Me.childElementsCollection = Nothing

            Dim currentMonth As VisibleMonth = Me.VisibleMonth

            Dim mvm As UltraMonthViewMultiBase = DirectCast(Me.ControlElement.UltraControl, UltraMonthViewMultiBase)
            Dim area As Rectangle = Me.RectInsideBorders
            Dim sizeInfo As UltraMonthViewMultiBase.MetricInfo = mvm.MonthSizeInfo

            ' Centres the week area horizontally inside the month. For example, a month 160 wide
            ' with a week area 147 wide gives (160 - 147) \ 2 = 6, and integer division drops the
            ' odd pixel.
            Dim dayAreaOffset As Integer = (sizeInfo.SingleMonthWithoutHeader.Width - sizeInfo.WeekAreaSize.Width) \ 2

            ' Leave some space between the next/previous month on both sides of 
            ' the special days.
            ' 
            If sizeInfo.ShowWeekNumberArea And dayAreaOffset < sizeInfo.DayAreaExtraPaddingOnRight Then
                dayAreaOffset -= sizeInfo.DayAreaExtraPaddingOnRight \ 2
            End If

            If dayAreaOffset > 0 Then
                area.Offset(dayAreaOffset, 0)
            End If

            ' currentMonth is used here without a check for Nothing.
            If currentMonth.HasDayOfWeekHeader Then
                Dim dowHeaderAreaElement As DayOfWeekHeaderAreaUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(DayOfWeekHeaderAreaUIElement), True), DayOfWeekHeaderAreaUIElement)

                Dim elementSize As Size = sizeInfo.WeekAreaSize

                If sizeInfo.IsPartialDayBorder Then
                    ' A partial day border needs one more pixel of height in the header.
                    elementSize.Height += 1
                End If

                If dowHeaderAreaElement Is Nothing Then
                    dowHeaderAreaElement = New DayOfWeekHeaderAreaUIElement(Me)
                End If

                ' Note that we need to set the the rect, not call adjust rect since
                ' adjust rect will adjust for borders as it shrinks the rect. In our 
                ' case DayOfWeekHeaderUIElement is within the month which already has
                ' the borders adjusted for and adjusting for borders again will
                ' causes extra 1 pixel chop off at the biotton right for the borders
                ' as few pixels will be offscreen in the scrolling element.
                '
                ' We set the height and then use that new rect to set the new rect of the 
                ' day element. The y adjustment is done only once so if there are other 
                ' elements after this, they are drawn higher by elementSize.Height pixels
                ' if the border style is partially invisible.
                dowHeaderAreaElement.Rect = New Rectangle(area.Location, elementSize)
                area.Y += elementSize.Height
                area.Height -= elementSize.Height

                Me.ChildElements.Add(dowHeaderAreaElement)
            End If

            ' We do not dirty week area element since its lightweight and should be
            '  just recreated. 
            '
            Dim weekAreaElement As WeekAreaUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(WeekAreaUIElement), True), WeekAreaUIElement)

            If weekAreaElement Is Nothing Then
                weekAreaElement = New WeekAreaUIElement(Me)
            End If

            weekAreaElement.Rect = area

            Me.ChildElements.Add(weekAreaElement)
        End Sub

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.monthViewMulti.ResolveMonthAppearance(Me.VisibleMonth, appearance, requestedProps)
        End Sub

    End Class

    Public Class MonthHeaderAreaUIElement
        Inherits HeaderUIElementBase

        Private monthViewMulti As UltraMonthViewMultiBase = Nothing

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent, False, False)
            monthViewMulti = DirectCast(Me.ControlElement.UltraControl, UltraMonthViewMultiBase)
        End Sub 'New

        Public Overrides ReadOnly Property BorderStyle As UIElementBorderStyle
            Get
                Return Me.monthViewMulti.BorderStyleMonthHeaderResolved
            End Get
        End Property

        Private ReadOnly Property VisibleMonth As VisibleMonth
            Get
                Return TryCast(GetContext(GetType(VisibleMonth), True), VisibleMonth)
            End Get
        End Property

        ' Added Office2003 style and VS2005 style painters.
        ' 
        Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
            Dim look As UltraCalendarLook = Me.monthViewMulti.CalendarLook
            If ViewStyle.Office2003 = look.ViewStyle OrElse ViewStyle.VisualStudio2005 = look.ViewStyle Then
                Return False
            Else
                Return MyBase.DrawTheme(drawParams)
            End If
        End Function

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.monthViewMulti.ResolveMonthHeaderAppearance(Me.VisibleMonth, appearance, requestedProps, False)
        End Sub

        Protected Overrides Sub PositionChildElements()
            Dim oldElements As UIElementsCollection = Me.ChildElements

            ' Clearing the child elements will result in the month ui elements getting
            ' disposed which will then unregister themselves from the OnControlChange.
            ' This is important because otherwise OnControlChange will keep getting
            ' called everytime Rect property is set on the DayUIElement since it causes
            ' OnControlChange. Since OnControlChange ends up calling DoLayout which
            ' in turn sets the rect of the months causing infinite recursion.
            Me.childElementsCollection = Nothing

            Dim currentMonth As VisibleMonth = Me.VisibleMonth
            ' With no visible month in the context, the header is left with no children, since the
            ' collection was already reset above.
            If currentMonth Is Nothing Then
                Return
            End If

            Dim monthDimensions As Size = Me.monthViewMulti.MonthDimensionsResolved
            Dim sizeInfo As UltraMonthViewMultiBase.MetricInfo = Me.monthViewMulti.MonthSizeInfo
            Dim headerPaddingWidth As Integer = sizeInfo.MonthHeaderPadding.Width, headerPaddingHeight As Integer = sizeInfo.MonthHeaderPadding.Height
            Dim area As Rectangle = Me.RectInsideBorders
            ' Negative inflation shrinks every side by the padding. For example, 100 x 20 with a
            ' padding of 4 x 2 becomes 92 x 16.
            area.Inflate(-headerPaddingWidth, -headerPaddingHeight)

            If Me.monthViewMulti.ScrollButtonsVisible Then

                Dim buttonSize As Integer = Math.Min(area.Height, area.Width)

                ' The top-left month reserves a square on the left and the top-right month
                ' reserves one on the right. In a single-column grid, both apply. For example, an
                ' area of 92 x 16 gives 16 pixel buttons and leaves 92 - 32 = 60 for the caption.
                If currentMonth.Col = 0 AndAlso currentMonth.Row = 0 Then
                    area.Width -= buttonSize
                    area.Offset(buttonSize, 0)
                End If

                If currentMonth.Row = 0 AndAlso currentMonth.Col = monthDimensions.Width - 1 Then
                    area.Width -= buttonSize
                End If
            End If

            Dim appearance As New AppearanceData()
            Dim requestedProps As AppearancePropFlags = AppearancePropFlags.AllRender
            ' The appearance is resolved here to obtain the image and the alignments used for
            ' layout. It is separate from the resolution done for drawing.
            Me.InitAppearance(appearance, requestedProps)

            ' Only an Image instance gets an image element. An image held in the appearance as any
            ' other kind of value is not laid out here.
            If TypeOf appearance.Image Is Image AndAlso (appearance.Image Is Nothing) = False Then
                Dim imageElement As ImageUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(ImageUIElement), True), ImageUIElement)

                Dim headerImage As Image = TryCast(appearance.Image, Image)
                If imageElement Is Nothing Then
                    imageElement = New ImageUIElement(Me, headerImage)
                Else
                    imageElement.Image = headerImage
                End If

                Dim unit As GraphicsUnit = GraphicsUnit.Pixel
                ' The image keeps its own pixel size, rounded up. Alignment only moves it within
                ' the caption area.
                Dim imageRect As Rectangle = Rectangle.Ceiling(headerImage.GetBounds(unit))
                DrawUtility.AdjustHAlign(appearance.ImageHAlign, imageRect, area)
                DrawUtility.AdjustVAlign(appearance.ImageVAlign, imageRect, area)

                imageElement.Rect = imageRect
                ChildElements.Add(imageElement)
            End If

            Dim monthCaption As String = Me.monthViewMulti.GetMonthCaption(Me.monthViewMulti.CalendarInfo.MonthsOfYear(currentMonth.Month.MonthNumber), currentMonth.Month.Year.YearNumber)
            Dim textElement As TextUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(TextUIElement), True), TextUIElement)
            If textElement Is Nothing Then
                textElement = New TextUIElement(Me, monthCaption)
            Else
                textElement.Text = monthCaption
            End If

            textElement.TextHAlign = appearance.TextHAlign
            textElement.TextVAlign = appearance.TextVAlign
            textElement.Rect = area

            Me.ChildElements.Add(textElement)

        End Sub

        Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            If Me.monthViewMulti.AllowMonthPopup Then
                If (e.Button And MouseButtons.Left) = MouseButtons.Left Then
                    ' Make sure we do not popup month popup when user heads toward the 
                    ' scroll buttons in the edges of the header.
                    Dim scrollButtonSize As Size = Me.monthViewMulti.MonthSizeInfo.ScrollButtonSize
                    Dim area As Rectangle = Me.RectInsideBorders

                    ' A band one scroll button wide is excluded at each edge, whether or not this
                    ' month shows buttons. For example, with X at 0, Right at 200 and a 16 pixel
                    ' button, only clicks with 16 < X < 184 open the popup. Returning True marks
                    ' the click as handled.
                    If e.X > area.X + scrollButtonSize.Width AndAlso e.X < area.Right - scrollButtonSize.Width Then
                        Me.monthViewMulti.ShowMonthPopup(Me.VisibleMonth, Me)
                        Return True
                    End If
                End If
            End If

            Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
        End Function

        Protected Overrides Sub DrawChildElements(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' The font override is applied to the draw parameters before the children are drawn,
            ' so the caption text uses it.
            If Me.monthViewMulti.OverrideFontSettings Then
                Me.monthViewMulti.InitializeFontOverride(drawParams.AppearanceData)
            End If
            ' Draw child elements of this element.
            MyBase.DrawChildElements(drawParams)
        End Sub    'DrawChildElements

    End Class

    ''' <summary>
    ''' One entry of the month popup list. It tracks whether the cursor is over it so that it can be
    ''' highlighted.
    ''' </summary>
    Public Class MonthPopupItemUIElement
        Inherits DependentTextUIElement

        Private mouseOverState As Boolean = True
        Private itemIndex As Integer = 0

        Public Sub New(ByVal parent As UIElement, ByVal monthPopupControl As UltraMonthPopupControl, ByVal index As Integer)
            MyBase.New(parent, monthPopupControl)
            Me.itemIndex = index

            ' Keep the mouse over on.
            Me.CheckIfMouseOverElement(False)
        End Sub

        Public ReadOnly Property Index As Integer
            Get
                Return itemIndex
            End Get
        End Property

        ''' <summary>
        ''' Reuses the element for another list position. The hover state is reset from the cursor
        ''' position, as in the constructor.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub Reset(ByVal index As Integer)
            Me.itemIndex = index

            'reset the state of the element and dependat objects associated with it 
            Me.mouseOverState = True
            Me.CheckIfMouseOverElement(False)
        End Sub

        Protected Overrides Sub OnMouseEnter()
            mouseOverState = True
            Me.Invalidate()
        End Sub

        Protected Overrides Sub OnMouseLeave()
            mouseOverState = False
            Me.Invalidate()
        End Sub

        Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
            drawParams.DrawBackColor(RectInsideBorders)
        End Sub

        ''' <summary>
        ''' Reads the cursor position on every call instead of relying on enter and leave events. It
        ''' never invalidates.
        ''' </summary>
        Public ReadOnly Property IsMouseOver As Boolean
            Get
                Me.CheckIfMouseOverElement(False)
                Return mouseOverState
            End Get
        End Property

        Public Sub CheckIfMouseOverElement(ByVal invalidate As Boolean)
            Dim mousePoint As Point = System.Windows.Forms.Control.MousePosition
            ' Control.MousePosition is in screen coordinates and is converted to the owning
            ' control's client coordinates before hit testing.
            mousePoint = Control.PointToClient(mousePoint)

            Dim lastIsMouseOverState As Boolean = Me.mouseOverState
            Me.mouseOverState = Me.PointInElement(mousePoint)

            ' The element is repainted only when the caller asks for it and the hover state has
            ' actually changed.
            If invalidate AndAlso Me.mouseOverState <> lastIsMouseOverState Then
                Me.Invalidate()
            End If
        End Sub


    End Class

End Namespace
