Imports Infragistics.Win
Imports System.Drawing

Imports System.Windows.Forms


Namespace Infragistics.Win.UltraWinSchedule.DayView

    ''' <summary>
    ''' Represents the ui element header for a day.
    ''' </summary>
    Public Class DayHeaderUIElement
        Inherits GroupColumnHeaderUIElementBase

#Region "Private Members"

        Private date_ As DateTime

        ' BR02960 Support nav for groupby by owner
        Private owner_ As Owner

        ''' <summary>
        ''' Remembered in OnMouseDown because OnDoubleClick receives no information about which
        ''' button was pressed.
        ''' </summary>
        Private lastMouseDownButton As MouseButtons = MouseButtons.None

#End Region 'Private Members

#Region "Constructor"

#Region "DCE Conversion 8/11/09"
        ' <summary>
        ' Creates an DayHeaderUIElement specified element of
        ' of 'parent' uielement.
        ' </summary>
        ' <param name="parent">Parent element of this DayHeaderUIElement.</param>
        ' <param name="visibleDayIndex">The index into the DayView.VisibleDays collection.</param>
#End Region ' DCE Conversion 8/11/09
        Public Sub New(ByVal parent As UIElement, ByVal visibleDayIndex As Integer)
            ' The first and last flags come from the header's position in VisibleDays, and a
            ' header built this way is never a group header.
            MyBase.New(parent, False, visibleDayIndex = 0, visibleDayIndex = (DirectCast(parent.Control, UltraDayView)).VisibleDays.Count - 1)

            Dim currentDay As VisibleDay = Me.DayView.VisibleDays(visibleDayIndex)
            Me.date_ = currentDay.Date

            ' NAS 5.3 Filtering
            ' Set the primary context to be the visible day.
            ' This is important because the header element 
            ' might be getting filtered
            Me.PrimaryContext = currentDay
        End Sub

#Region "DCE Conversion 8/11/09"
        ' <summary>
        ' Creates a DayHeaderUIElement with no specified element of
        ' of 'parent' uielement.
        ' </summary>
        ' <param name="parent">Parent element of this DayHeaderUIElement.</param>
        ' <param name="date">Date for this new DayHeaderUIElement.</param>
        ' <param name="isGroupHeader">True if the header being created is the header for the source date in the group.</param>
        ' <param name="isFirstVisibleHeader">True if this is the first header in the group that is visible.</param>
        ' <param name="isLastVisibleHeader">True if this is the last header in the group that is visible.</param>
        ' <param name="owner">The <see cref="T:Owner"/> for this UIElement.</param>
#End Region ' DCE Conversion 8/11/09
        Public Sub New(ByVal parent As UIElement, ByVal [date] As DateTime, ByVal isGroupHeader As Boolean, ByVal isFirstVisibleHeader As Boolean, ByVal isLastVisibleHeader As Boolean, ByVal owner As Owner)

            MyBase.New(parent, isGroupHeader, isFirstVisibleHeader, isLastVisibleHeader)

            Me.date_ = [date]

            ' Unlike the index-based constructor, this one sets the primary context to the date
            ' itself rather than to the VisibleDay.
            Me.PrimaryContext = [date]

            ' BR02960 Support nav for groupby by owner
            Me.owner_ = owner
        End Sub
#End Region 'Constructor

#Region "Base Class Overrides"

        Protected Overrides Sub DrawBorders(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            MyBase.DrawBorders(drawParams)

            ' Compares the full DateTime value, so a date carrying a time of day is not treated as
            ' today.
            Dim isToday As Boolean = Me.date_ = DateTime.Today

            If isToday Then
                Dim borderColor As Color = Me.DayView.TodayBorderColor

                ' only draw if color is not empty (empty means not set)
                If Not borderColor.IsEmpty Then
                    Dim borderRectangle As Rectangle = Me.Rect
                    Dim parentRect As Rectangle = Me.RectInsideBorders

                    'Draw the bottom day header border
                    Dim borderPen As Pen = Infragistics.Win.Utilities.CreatePen(borderColor)

                    ' BR27037
                    'When drawing a line at the bounds of a control or there of, we must reduce
                    'the coord by one for the bottom and/or right as appropriate.  Our callers
                    'provide a rectangle that actually covers 1 pixel more than is actually
                    'drawn.  This is because they fill up to the pixel, but the do not draw
                    'on that pixel as it is actually beyond/outside the rect.
                    '
                    'There are a couple exceptions, particularly with respect to borders, but
                    'for coloring in we do not draw on the actual bounds pixel that can be
                    'determined from the bounds rect.
                    Dim offset As Integer = If(Me.IsLastVisibleHeader, 1, 0)
                    ' The line is drawn on the last pixel row, across the inside-border width. For
                    ' the last visible header it stops one pixel short on the right.
                    drawParams.Graphics.DrawLine(borderPen, New Point(parentRect.Left, borderRectangle.Bottom - 1), New Point(parentRect.Right - offset, borderRectangle.Bottom - 1))
                    ' BR29015
                    'We need to dispose the new pen after we've drawn with it.
                    borderPen.Dispose()
                End If
            End If

        End Sub

        ''' <summary>
        ''' DateTime and VisibleDay requests are answered from this header's date. A request for
        ''' Owner, or a type derived from it, returns the header's owner when one is set. Any other
        ''' request goes to the parent only when checkParentElementContexts is True; otherwise the
        ''' result is Nothing.
        ''' </summary>
        Public Overrides Function GetContext(ByVal type As Type, ByVal checkParentElementContexts As Boolean) As Object
            ' WTR404
            ' The only thing people care about is 
            ' the date so if they ask for a datetime
            ' or visible day, give it to them
            If type Is GetType(VisibleDay) Then
                ' VisibleDays is indexed by date here, so this gives the VisibleDay for the
                ' header's date.
                Return Me.DayView.VisibleDays(Me.date_)
            ElseIf type Is GetType(DateTime) Then
                Return Me.date_
            ElseIf GetType(Owner).IsAssignableFrom(type) AndAlso Me.owner_ IsNot Nothing Then ' BR02960 Support nav for groupby by owner
                Return Me.owner_
            Else
                If Me.Parent IsNot Nothing Then
                    If checkParentElementContexts Then
                        Return Me.Parent.GetContext(type)
                    End If
                End If

                Return Nothing
            End If
        End Function

        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            Dim schedule As UltraDayView = Me.DayView

            schedule.ResolveDayHeaderAppearance(Me.date_, appearance, requestedProps)

            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
            MyBase.OnDoubleClick(adjustableArea)

            Dim view As UltraDayView = Me.DayView
            ' Only a left-button double-click opens the dialog, and a locked owner blocks it. Any
            ' in-place edit is ended before the dialog is shown.
            If view.AutoAppointmentDialog AndAlso Me.lastMouseDownButton = MouseButtons.Left Then
                If (Me.owner_ IsNot Nothing) AndAlso Me.owner_.Locked Then
                    Return
                End If
                view.InPlaceApptEditManager.EndCurrentEdit(True)
                view.DisplayAppointmentDialog(True, Me.date_, Me.owner_)
            End If
        End Sub

        Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            Dim returnVal As Boolean = MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
            ' Recorded after the base handler runs, for OnDoubleClick to check. ActiveOwner is
            ' then set even when the header has no owner, in which case it becomes Nothing.
            Me.lastMouseDownButton = e.Button

            ' BR02960 Support nav for groupby by owner
            Me.DayView.ActiveOwner = Me.owner_

            Return returnVal
        End Function

        Public Overrides ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
            Get
                Dim view As UltraDayView = Me.DayView
                ' Column headers select their VisibleDay, and so does every header when grouping
                ' dates within owners. A date group header under OwnerWithinDate falls back to the
                ' base selectable item.
                If view.GroupingStyle = DayViewGroupingStyle.DateWithinOwner OrElse Not Me.IsGroupHeader Then
                    Return view.VisibleDays(Me.date_)
                End If
                Return MyBase.SelectableItem
            End Get
        End Property

#End Region 'Base Class Overrides

#Region "Methods"

        ''' <summary>
        ''' Lays out optional group scroll buttons, an optional image and the header text. The date
        ''' format is chosen for the width left over after the buttons and the image.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Dim view As UltraDayView = Me.DayView
            Dim parentRect As Rectangle = Me.RectInsideBorders
            Dim textContents As String = String.Empty
            Dim xInset As Integer = 0
            Dim childCollection As UIElementsCollection = Me.ChildElements

            Me.childElementsCollection = Nothing

            ' Do we need Scroll buttons?
            If Me.IsFirstVisibleHeader OrElse Me.IsLastVisibleHeader Then
                Dim groupElement As GroupUIElement = TryCast(Me.GetAncestor(GetType(GroupUIElement)), GroupUIElement)

                ' Scroll buttons appear only on the outermost headers of a group while grouping
                ' OwnerWithinDate, and never when printing.
                If groupElement IsNot Nothing AndAlso view.GroupingStyle = DayViewGroupingStyle.OwnerWithinDate AndAlso _
                    view.NeedGroupScrollButtons AndAlso Not view.IsPrint Then

                    Dim scrollButtonWidth As Integer = 0

                    If Me.IsFirstVisibleHeader Then
                        scrollButtonWidth = GroupScrollButtonUIElement.AddScrollButton(Me, childCollection, parentRect, True)
                    End If

                    If Me.IsLastVisibleHeader Then
                        scrollButtonWidth = Math.Max(scrollButtonWidth, GroupScrollButtonUIElement.AddScrollButton(Me, childCollection, parentRect, False))
                    End If

                    ' Inflate shrinks both sides by the wider button width, even when only one
                    ' button was added. For example, a 100-wide rect with 16-wide buttons leaves
                    ' 68, starting 16 pixels in.
                    parentRect.Inflate(-scrollButtonWidth, 0)
                End If
            End If

            ' let's cache the appearance so we only have to do this once
            Dim resolvedAppearance As New AppearanceData
            Dim appDataFlags As AppearancePropFlags = AppearancePropFlags.FontName Or _
                AppearancePropFlags.TextHAlign Or AppearancePropFlags.TextVAlign Or _
                AppearancePropFlags.ImageHAlign Or AppearancePropFlags.ImageVAlign Or _
                AppearancePropFlags.Image Or AppearancePropFlags.FontBold Or _
                AppearancePropFlags.FontItalic Or AppearancePropFlags.FontUnderline Or _
                AppearancePropFlags.FontStrikeout Or AppearancePropFlags.FontSize

            ' The appearance is resolved once here and reused for choosing the format, measuring
            ' the text and placing the image.
            Me.InitAppearance(resolvedAppearance, appDataFlags)

            Dim haveImage As Boolean = resolvedAppearance.Image IsNot Nothing AndAlso TypeOf resolvedAppearance.Image Is Image
            Dim headerImage As Image = TryCast(resolvedAppearance.Image, Image)

            Dim extent As Integer = parentRect.Width
            Dim imageHeight As Integer = parentRect.Height - 1

            If haveImage Then
                ' Reserves the image width plus 4 pixels before a format is picked. For example, a
                ' 120-wide header with a 16-wide image tests formats against 100.
                extent -= headerImage.Width + 4
                imageHeight = Math.Min(imageHeight, headerImage.Height)
            End If

            ' create a local variable for the VisibleDay we are working with
            Dim currentDay As VisibleDay = view.VisibleDays(Me.date_)

            Dim hasText As Boolean = Not currentDay.Text Is Nothing AndAlso currentDay.Text.Length > 0

            ' A VisibleDay's own Text is shown as it is; a date format is computed only when there
            ' is no such text.
            If Not hasText Then
                textContents = Me.GetDayHeaderFormat(extent, resolvedAppearance)
            End If

            Dim element As TextUIElement = DirectCast(UIElement.ExtractExistingElement( _
                childCollection, GetType(TextUIElement), True), TextUIElement)

            If element Is Nothing Then
                element = New TextUIElement(Me, "foo")
            Else
                ' make sure any default aligns are restored
                element.TextHAlign = HAlign.Default
                element.TextVAlign = VAlign.Default
            End If

            Dim textRect As Rectangle = parentRect
            Dim bounds As Rectangle = textRect

            If haveImage Then
                ' Left and right images are placed first, and their width plus 2 pixels is taken
                ' from the text bounds. Centered images are placed only after the text has been
                ' measured.
                If resolvedAppearance.ImageHAlign = HAlign.Left OrElse resolvedAppearance.ImageHAlign = HAlign.Right Then
                    Dim imageElement As New ImageUIElement(Me, headerImage)
                    Dim imageRect As Rectangle = textRect
                    If resolvedAppearance.ImageHAlign = HAlign.Left Then
                        imageRect.X += 2
                        imageRect.Width = headerImage.Width
                        imageRect.Height = imageHeight
                        bounds.X += imageRect.Width + 2
                        bounds.Width -= imageRect.Width + 2
                    Else
                        imageRect.X = imageRect.Right - headerImage.Width - 2
                        imageRect.Width = headerImage.Width
                        imageRect.Height = imageHeight

                        ' BR13295
                        xInset = If(view.FlatMode, 2, 4)

                        imageRect.X -= xInset
                        bounds.Width -= imageRect.Width + 2
                    End If

                    ' honor the image's vertical align
                    If imageRect.Height < textRect.Height Then
                        Select Case resolvedAppearance.ImageVAlign
                            Case VAlign.Top
                                imageRect.Y += 2
                                Exit Select

                            Case VAlign.Default, VAlign.Middle

                                imageRect.Y += ((textRect.Height - imageRect.Height) \ 2)
                                Exit Select

                            Case VAlign.Bottom

                                imageRect.Y = textRect.Bottom - imageRect.Height - 3
                                Exit Select
                        End Select
                    End If

                    imageElement.Rect = imageRect
                    Me.ChildElements.Add(imageElement)
                End If
            End If

            Dim textSize As Size = Size.Empty
            Dim headerText As String = String.Empty

            If hasText Then
                headerText = currentDay.Text
            ElseIf "d".Equals(textContents) Then
                ' A single "d" on its own is a standard format; use the custom day specifier
                headerText = currentDay.Date.ToString("%d")
            Else
                headerText = currentDay.Date.ToString(textContents)
            End If

            textSize = view.MeasureString(resolvedAppearance, Nothing, headerText)

            Dim stringWidth As Integer = textSize.Width
            If haveImage Then
                If resolvedAppearance.ImageHAlign = HAlign.Center OrElse resolvedAppearance.ImageHAlign = HAlign.[Default] Then
                    ' A centered image moves with the text, so the image width plus 4 pixels
                    ' counts toward the width being centered.
                    stringWidth += headerImage.Width + 4
                End If
            End If

            ' Text narrower than the bounds is right-aligned or centered by moving the bounds.
            ' Wider text keeps the full bounds. For example, 60-wide centered text in 100-wide
            ' bounds starts 20 pixels in.
            If resolvedAppearance.TextHAlign <> HAlign.Left Then
                If stringWidth < bounds.Width Then
                    If resolvedAppearance.TextHAlign = HAlign.Right Then
                        bounds.X = bounds.Right - stringWidth

                        ' BR13295
                        xInset = If(view.FlatMode, 2, 4)

                        bounds.X -= xInset
                    Else
                        bounds.X += ((bounds.Width - stringWidth) \ 2)
                    End If

                    bounds.Width = stringWidth
                End If
            End If

            If haveImage Then
                ' if we aren't aligned left then draw an image between left side and image 
                If resolvedAppearance.ImageHAlign = HAlign.Center OrElse resolvedAppearance.ImageHAlign = HAlign.[Default] Then
                    Dim imageElement As New ImageUIElement(Me, headerImage)
                    Dim imageRect As Rectangle = bounds
                    imageRect.X += 2
                    imageRect.Width = headerImage.Width
                    imageRect.Height = imageHeight

                    ' honor vertical align
                    If imageRect.Height + 2 < bounds.Height Then
                        Select Case resolvedAppearance.ImageVAlign
                            Case VAlign.Top
                                imageRect.Y += 2
                                Exit Select

                            Case VAlign.Default, VAlign.Middle

                                imageRect.Y += ((bounds.Height - imageRect.Height) \ 2)
                                Exit Select

                            Case VAlign.Bottom

                                imageRect.Y = bounds.Bottom - imageRect.Height - 3
                                Exit Select
                        End Select
                    End If

                    imageElement.Rect = imageRect
                    Me.ChildElements.Add(imageElement)

                    ' The text starts after the image and its 4-pixel gap.
                    bounds.X += imageRect.Width + 4
                    bounds.Width -= imageRect.Width + 4
                End If
            End If

            element.Rect = bounds

            element.Text = headerText
            Me.ChildElements.Add(element)
        End Sub

        ''' <summary>
        ''' Must be called when reusing an element, so that the date, owner, flags and primary
        ''' context match the new column.
        ''' </summary>
        Friend Overloads Sub Initialize(ByVal [date] As System.DateTime, ByVal isGroupHeader As Boolean, ByVal isFirstVisibleHeader As Boolean, ByVal isLastVisibleHeader As Boolean, ByVal owner As Owner)
            MyBase.Initialize(isGroupHeader, isFirstVisibleHeader, isLastVisibleHeader)

            Me.date_ = [date]

            Me.PrimaryContext = [date]

            ' BR02960 Support nav for groupby by owner
            Me.owner_ = owner
        End Sub

        ''' <summary>
        ''' When DayTextFormat is set, it is returned without any measuring. Otherwise the result is
        ''' the first of four shortened forms of the long date pattern that fits for every visible
        ''' day.
        ''' </summary>
        Friend Function GetDayHeaderFormat(ByVal availableSpace As Integer, ByVal appearanceData As AppearanceData) As String

            ' First check if they have supplied the format.
            '
            Dim view As UltraDayView = Me.DayView

            If view.DayTextFormat IsNot Nothing AndAlso view.DayTextFormat.Length > 0 Then
                Return view.DayTextFormat
            End If

            ' Use a Graphics loaded with bitmaps and the Font used for drawing
            ' the Appointments to calulate the string metrics.
            '
            Dim fits As Boolean = False

            Dim cachedGraphics As Graphics = view.GetCachedGraphics()

            Dim returnedString As String = String.Empty
            Dim formatString As String

            Dim fontTemp As Font = appearanceData.CreateFont(view.Font)

            ' If the ImgAppearance resolved font was null then put
            ' the display font into it.
            '
            Dim drawFont As Font
            Dim disposeFont As Boolean
            ' Only a font created here is disposed in the Finally block; the view's own Font is
            ' left alone.
            If fontTemp Is Nothing Then
                disposeFont = False
                drawFont = view.Font
            Else
                disposeFont = True
                drawFont = fontTemp
            End If

            Dim i As Integer
            Dim j As Integer
            Dim textSize As Size

            Try
                ' Work thru the increasingly shortened formats figuring out
                ' how many can fit.
                '
                For i = 0 To 3

                    ' Indicate that we could not fit the entire Appointment text in the space available.
                    '
                    fits = False

                    Select Case i
                        Case 0
                            formatString = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.LongDatePattern
                            ' Strip out unnecessary information from the DateTimeFormat string.
                            '
                            UltraScheduleControlBase.StripYearPortionFromFormatString(formatString)
                            UltraScheduleControlBase.CleanFormatString(formatString)
                            UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)
                            Exit Select

                        Case 1
                            formatString = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.LongDatePattern
                            ' Strip out unnecessary information from the DateTimeFormat string.
                            '
                            UltraScheduleControlBase.StripYearPortionFromFormatString(formatString)
                            UltraScheduleControlBase.CleanFormatString(formatString)
                            UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)
                            UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("MMMM", "MMM", formatString)
                            UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)

                            Exit Select
                        Case 2
                            formatString = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.LongDatePattern
                            ' Strip out unnecessary information from the DateTimeFormat string.
                            '
                            UltraScheduleControlBase.StripYearPortionFromFormatString(formatString)
                            UltraScheduleControlBase.CleanFormatString(formatString)
                            UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)
                            UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("MMMM", "MMM", formatString)
                            UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)
                            UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("dddd", "ddd", formatString)
                            UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)
                            Exit Select
                        Case 3
                            formatString = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.LongDatePattern
                            ' Strip out unnecessary information from the DateTimeFormat string.
                            '
                            UltraScheduleControlBase.StripYearPortionFromFormatString(formatString)
                            UltraScheduleControlBase.CleanFormatString(formatString)
                            UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)
                            UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("M", String.Empty, formatString)
                            UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)
                            UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("dddd", "ddd", formatString)

                            ' If a single day of the month was in the format, make sure we
                            ' leave it as two digits.
                            ' 
                            If "d".Equals(formatString) Then
                                formatString = "dd"
                            End If

                            UltraScheduleControlBase.ReplaceIfNotInsideLiteralString(",", String.Empty, formatString)
                            UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("  ", " ", formatString)
                            UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)

                            Exit Select

                        Case Else
                            formatString = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
                            ' Strip out unnecessary information from the DateTimeFormat string.
                            '
                            UltraScheduleControlBase.StripYearPortionFromFormatString(formatString)
                            UltraScheduleControlBase.CleanFormatString(formatString)
                            UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)
                            Exit Select
                    End Select

                    ' UWS302
                    For j = 0 To view.VisibleDays.Count - 1

                        ' Setup the string to use. This may need to be modified
                        ' for use next time thru the loop.
                        '
                        returnedString = formatString

                        view.ApplyDayOfWeekDescriptionToFormatString(view.VisibleDays(j).Day.Date, returnedString)
                        view.ApplyMonthOfYearDescriptionToFormatString(view.VisibleDays(j).Day.Date, returnedString)

                        ' how many chars can fit in the available space?
                        '
                        textSize = DrawUtility.MeasureString(cachedGraphics, view.VisibleDays(j).Day.Date.ToString(returnedString), drawFont).ToSize

                        If textSize.Width > availableSpace Then

                            ' No. String did not fit.
                            '
                            fits = True

                            Exit For
                        End If

                        view.ApplyDayOfWeekDescriptionToFormatString(view.VisibleDays(j).Day.Date, formatString)
                        view.ApplyMonthOfYearDescriptionToFormatString(view.VisibleDays(j).Day.Date, formatString)
                    Next j

                    ' Check if a day did not fit.
                    If Not fits Then

                        ' Since the entire string could fit use it.
                        '
                        Return formatString

                    End If
                Next i

                ' If we get here then we couldn't find a !@#$% thing that would fit.
                ' Just show whole date.
                '
                formatString = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern

                ' Strip out unnecessary information from the DateTimeFormat string.
                '
                UltraScheduleControlBase.StripYearPortionFromFormatString(formatString)
                UltraScheduleControlBase.CleanFormatString(formatString)
                UltraScheduleControlBase.StripLiteralsOffEndsOfDateFormatString(formatString)

                ' Return the Format string.
                ' 
                Return formatString
            Finally
                ' Release the Graphics loaded with bitmaps
                ' 
                view.ReleaseCachedGraphics(cachedGraphics)

                If disposeFont Then
                    drawFont.Dispose()
                End If
            End Try
        End Function

#End Region 'Methods


#Region "Properties"

#Region "DCE Conversion 8/11/09"
        ' <summary>
        ' The Date of this DayHeaderUIElement.
        ' </summary>
#End Region ' DCE Conversion 8/11/09
        Public ReadOnly Property [Date]() As DateTime
            Get
                Return Me.date_
            End Get
        End Property '  DateTime

#End Region 'Properties

#Region "Private Constants"

        ' Changed the constants to be named constants because they are used in other pieces 
        ' of code as well.
        Friend Shared ReadOnly FONT_NAME As String = "Tahoma"
        Friend Shared ReadOnly FONT_SIZE As Integer = 8
        Friend Shared ReadOnly FONT_BOLD As DefaultableBoolean = DefaultableBoolean.[False]
        Friend Shared ReadOnly FONT_ITALIC As DefaultableBoolean = DefaultableBoolean.[False]
        Friend Shared ReadOnly FONT_UNDERLINE As DefaultableBoolean = DefaultableBoolean.[False]
        Friend Shared ReadOnly FONT_STRIKEOUT As DefaultableBoolean = DefaultableBoolean.[False]

#End Region 'Private Constants

    End Class
End Namespace
