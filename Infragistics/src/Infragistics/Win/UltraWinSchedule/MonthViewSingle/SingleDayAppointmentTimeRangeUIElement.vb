' Lays out the time part of a single-day appointment as a strip at the left edge of the parent
' appointment element, showing either formatted time text or one or two clock images. The
' constructor fixes the strip's width from the parent's inner area, and the parent uses that width
' to place the subject element to its right. Each layout pass clears the children and rebuilds
' them, resolving the appointment's appearance through the owning control. The clock path uses the
' same end-time and width test in both places, so the strip's width matches the number of clocks
' added.
Imports Infragistics.Win.UltraWinSchedule
Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle
Public Class SingleDayAppointmentTimeRangeUIElement
    Inherits UIElement
    Public Sub New(ByVal parent As UIElement)
        MyBase.New(parent)
        ' Both casts assume the control is an UltraMonthViewSingleBase and the parent is a
        ' SingleDayAppointmentUIElement; any other owner throws an InvalidCastException here.
        Dim mvs As UltraMonthViewSingleBase = DirectCast(control, UltraMonthViewSingleBase)
        Dim widthOfClock As Integer = mvs.GetClockImageSizeConst()
        Dim widthOfWhiteSpace As Integer = mvs.AppointmentPadding
        Dim singleDayAppointmentUI As SingleDayAppointmentUIElement = DirectCast(MyBase.Parent, SingleDayAppointmentUIElement)
        Dim widthOfRect As Integer = 0
        ' For text styles the width is the measured width of the time string. For the clock style,
        ' with a clock size of 16 and padding of 4, a parent inner width above 64 with end time
        ' visible gives 16*2+2 = 34, and otherwise 16+2 = 18.
        If mvs.TimeDisplayStyle <> TimeDisplayStyleEnum.Clock Then
            Dim sz As Size = mvs.MeasureString(singleDayAppointmentUI.GetTimeRangeDisplayString(False), Parent)
            widthOfRect = sz.Width

        Else
            ' This condition must stay the same as the one in AddChildUIElements, or the strip
            ' would be sized for a different number of clocks than it draws.
            If mvs.AppointmentEndTimeVisible AndAlso singleDayAppointmentUI.RectInsideBorders.Width > widthOfClock * 4 Then
                widthOfRect = widthOfClock * 2 + widthOfWhiteSpace \ 2
            Else
                widthOfRect = widthOfClock + widthOfWhiteSpace \ 2
            End If
        End If
        ' The strip is anchored at the parent's inner top-left and takes its full inner height, so
        ' only the width varies.
        Me.Rect = New Rectangle(singleDayAppointmentUI.RectInsideBorders.Left, singleDayAppointmentUI.RectInsideBorders.Top, widthOfRect, singleDayAppointmentUI.RectInsideBorders.Height)
    End Sub

    ' Don't draw the base class background
    '
    Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
        ' no implementation intentional
    End Sub

    ''' <summary>
    ''' No border is drawn, so the strip blends into the parent appointment's own border.
    ''' </summary>
    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.None
        End Get
    End Property

    ''' <summary>
    ''' Clipping keeps text or clocks that are wider than the computed width inside the strip.
    ''' </summary>
    Protected Overrides ReadOnly Property ClipChildren() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Nothing is reused between layout passes; every child is recreated from the current
    ''' appointment and settings.
    ''' </summary>
    Protected Overrides Sub PositionChildElements()
        If Not Me.childElementsCollection Is Nothing Then
            Me.childElementsCollection.Clear()
        End If
        Me.AddChildUIElements()
    End Sub

    ''' <summary>
    ''' Only the cursor property is resolved; when the appointment appearance sets no cursor, the
    ''' SizeAll cursor is shown.
    ''' </summary>
    Public Overrides ReadOnly Property Cursor() As Cursor
        Get
            Dim mv As UltraMonthViewSingleBase = DirectCast(MyBase.Control, UltraMonthViewSingleBase)
            Dim sdaUIElem As SingleDayAppointmentUIElement = DirectCast(Me.Parent, SingleDayAppointmentUIElement)
            Dim appData As New AppearanceData
            Dim flags As AppearancePropFlags = AppearancePropFlags.Cursor
            mv.ResolveAppointmentAppearance(sdaUIElem.Appointment, appData, flags)
            If appData.Cursor IsNot Nothing Then
                Return appData.Cursor
            End If
            Return Cursors.SizeAll
        End Get
    End Property

    Private Sub AddChildUIElements()

        Dim mv As UltraMonthViewSingleBase = DirectCast(MyBase.Control, UltraMonthViewSingleBase)
        Dim sdaUIElem As SingleDayAppointmentUIElement = DirectCast(Me.Parent, SingleDayAppointmentUIElement)

        ' Resolve the UIElement's appearance
        Dim appData As New AppearanceData()
        Dim flags As New AppearancePropFlags()
        ' All render properties are resolved, because the alignment, font and back color are all
        ' read below.
        flags = AppearancePropFlags.AllRender
        mv.ResolveAppointmentAppearance(sdaUIElem.Appointment, appData, flags)

        ' Get the font to use
        Dim fontToUse As Font = mv.Font
        ' Any font created from the appearance is only used to align the text and is disposed at
        ' the end of this method.
        Dim dummyFont As Font = Nothing
        If appData.HasFontData Then
            dummyFont = appData.CreateFont(fontToUse)
            If dummyFont IsNot Nothing Then
                fontToUse = dummyFont
            End If
        End If

        If mv.TimeDisplayStyle <> TimeDisplayStyleEnum.Clock Then
            ' Add text UIElement
            Dim textElem As New TextUIElement(Me, sdaUIElem.GetTimeRangeDisplayString(False))
            Me.ChildElements.Add(textElem)


            ' Align the child TextUIElements within the TimeRangeUIElement: 
            Dim szText As Size = mv.MeasureString(sdaUIElem.GetTimeRangeDisplayString(False), Parent)
            ' The text is aligned inside the strip using the resolved horizontal and vertical text
            ' alignment, converted to a ContentAlignment.
            mv.AlignTextUIElement(textElem, fontToUse, mv.ConvertHAlignVAlignToContentAlignment(appData.TextHAlign, appData.TextVAlign))

        Else
            Dim clockImgSize As Integer = mv.GetClockImageSizeConst()

            Dim uie As SingleDayAppointmentUIElement = DirectCast(Parent, SingleDayAppointmentUIElement)
            Dim appt As Appointment = uie.Appointment
            Dim appDataRef = appData
            Dim requestedPropsRef As AppearancePropFlags

            ' If the Appt is does not have background color specified - use the background color for the date
            ' in which the appt starts in -
            ' Only draw clock in the appointment start time. The start time (clock) must be drawn with either 
            ' the background color of the resolved appointment or the background color of the appointment date.
            If appDataRef.BackColor = Color.Transparent Then
                ' For a transparent appointment back color, the color is cleared and resolved
                ' again from the day on which the appointment starts, for the appointment's owner,
                ' so the clock image gets a back color to draw with.
                requestedPropsRef = AppearancePropFlags.BackColor
                appDataRef.BackColor = Color.Empty
                mv.ResolveDayAppearance(appt.StartDateTime.Date, appDataRef, requestedPropsRef, appt.Owner)
            End If

            ' The start clock is always added on the clock path, and it is drawn from the start
            ' time with the resolved appearance.
            Dim startTimeClock As New ImageUIElement(Me, Clock.GetClockImage(appt.StartDateTime, appDataRef))
            Me.ChildElements.Add(startTimeClock)
            Dim endTimeClock As ImageUIElement = Nothing

            ' The end clock is added only when end times are shown and the parent is wider than
            ' four clocks.
            If mv.AppointmentEndTimeVisible AndAlso uie.RectInsideBorders.Width > clockImgSize * 4 Then
                endTimeClock = New ImageUIElement(Me, Clock.GetClockImage(appt.EndDateTime, appDataRef))
                Me.ChildElements.Add(endTimeClock)
            End If

            Dim insideRect As Rectangle = Me.RectInsideBorders

            Dim x As Integer = insideRect.Left + mv.AppointmentPadding \ 2
            ' Vertically centred plus one pixel: with an inner height of 20 and a clock of 16, y =
            ' top + (10 - 8) + 1 = top + 3.
            Dim y As Integer = insideRect.Top + (insideRect.Height \ 2 - clockImgSize \ 2) + 1

            startTimeClock.Rect = New Rectangle(x, y, clockImgSize, clockImgSize)

            If Not endTimeClock Is Nothing Then
                ' The end clock sits one pixel to the right of the start clock, on the same row.
                endTimeClock.Rect = New Rectangle(startTimeClock.Rect.Right + 1, y, clockImgSize, clockImgSize)
            End If
        End If

        If dummyFont IsNot Nothing Then
            dummyFont.Dispose()

        End If

    End Sub

End Class
End Namespace
