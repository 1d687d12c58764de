' Lays out the children of the print control's root element according to the print document's
' PrintStyle. PositionChildElements dispatches on that style. Daily, Weekly, Monthly and Yearly
' get one CalendarSectionUIElement, capped at MaximumCalendarSectionHeight. TriFold gets three
' side-by-side sections chosen by TriFoldStyleLeft, TriFoldStyleCenter and TriFoldStyleRight.
' CalendarDetails and Memo stack one block per item of the current page, from top to bottom. Each
' path looks for an existing child of the needed type with ExtractExistingElement before
' constructing a new one, so elements carry over between layouts. The print flag and the colour
' mode are also answered from the document.
Imports System
Imports System.Drawing


Namespace Infragistics.Win.UltraWinSchedule.Printing

    ' A UIElement that is the root of an UltraSchedulePrintControl
    Public Class SchedulePrintControlUIElement
        Inherits ControlUIElementBase

        Friend Sub New(ByVal control As UltraSchedulePrintControl)
            MyBase.New(control, control)
        End Sub


#Region "Properties"

        Private ReadOnly Property PrintControl() As UltraSchedulePrintControl
            Get
                Return TryCast(Me.Control, UltraSchedulePrintControl)
            End Get
        End Property

        Private ReadOnly Property PrintDocument() As UltraSchedulePrintDocument
            Get
                Return Me.PrintControl.PrintDocument
            End Get
        End Property

#End Region ' Properties

#Region "Methods"

        ''' <summary>
        ''' The three section elements are built from the current children before the collection is
        ''' cleared, so elements of a matching type can be reused and not rebuilt.
        ''' </summary>
        Private Sub PositionTriFoldSections()
            Dim sectionLeft As UIElement = CreateTriFoldSectionElement(Me.childElementsCollection, Me.PrintDocument.TriFoldStyleLeft)
            Dim sectionCenter As UIElement = CreateTriFoldSectionElement(Me.childElementsCollection, Me.PrintDocument.TriFoldStyleCenter)
            Dim sectionRight As UIElement = CreateTriFoldSectionElement(Me.childElementsCollection, Me.PrintDocument.TriFoldStyleRight)

            Me.ChildElements.Clear()

            Dim bounds As Rectangle = Me.RectInsideBorders
            ' Subtracting 4 leaves a 2-pixel gap between left and center and between center and
            ' right. For example, an inside width of 304 gives boundsWidth 300 and eachWidth 100:
            ' left covers 0–100, center 102–202 and right 204–304.
            Dim boundsWidth As Integer = bounds.Width - 4 ' border on each side of each element
            ' All three sections share this height, which is the inside height capped at the
            ' document's maximum calendar section height.
            bounds.Height = Math.Min(bounds.Height, Me.PrintDocument.MaximumCalendarSectionHeight)

            Dim eachWidth As Integer = boundsWidth \ 3

            ' Left Section
            sectionLeft.Rect = New Rectangle(bounds.Left, bounds.Top, eachWidth, bounds.Height)
            Me.ChildElements.Add(sectionLeft)

            ' Center Section
            sectionCenter.Rect = New Rectangle(bounds.Left + eachWidth + 2, bounds.Top, boundsWidth - eachWidth * 2, bounds.Height)
            Me.ChildElements.Add(sectionCenter)

            ' Right Section
            sectionRight.Rect = New Rectangle(bounds.Right - eachWidth, bounds.Top, eachWidth, bounds.Height)
            Me.ChildElements.Add(sectionRight)
        End Sub 'PositionTriFoldSections

        ''' <summary>
        ''' Maps a tri-fold style to an element. Both notes styles share NotesAreaUIElement and
        ''' differ only in DrawLines. CalendarInfoNotesArea has its own element type. Every other
        ''' style becomes a CalendarSectionUIElement whose view is chosen from Daily, Weekly,
        ''' Monthly or Yearly.
        ''' </summary>
        Private Function CreateTriFoldSectionElement(ByVal oldElements As UIElementsCollection, ByVal sectionStyle As TriFoldSectionStyle) As UIElement
            Select Case sectionStyle
                Case TriFoldSectionStyle.BlankNotesArea, TriFoldSectionStyle.LinedNotesArea
                    Dim notesElement As NotesAreaUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(NotesAreaUIElement), True), NotesAreaUIElement)
                    If notesElement Is Nothing Then
                        notesElement = New NotesAreaUIElement(Me)
                    End If
                    ' Lines are drawn only for LinedNotesArea. A reused element has the flag reset
                    ' here, so a previous lined setting does not linger.
                    notesElement.DrawLines = sectionStyle = TriFoldSectionStyle.LinedNotesArea
                    Return notesElement
                Case TriFoldSectionStyle.CalendarInfoNotesArea
                    Dim calendarInfoNotesElement As CalendarInfoNotesAreaUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(CalendarInfoNotesAreaUIElement), True), CalendarInfoNotesAreaUIElement)
                    If calendarInfoNotesElement Is Nothing Then
                        calendarInfoNotesElement = New CalendarInfoNotesAreaUIElement(Me)
                    End If

                    Return calendarInfoNotesElement

                Case Else
                    Dim calendarSectionElement As CalendarSectionUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(CalendarSectionUIElement), True), CalendarSectionUIElement)
                    If calendarSectionElement Is Nothing Then
                        calendarSectionElement = New CalendarSectionUIElement(Me)
                    End If
                    Select Case sectionStyle
                        Case TriFoldSectionStyle.Daily
                            calendarSectionElement.SectionStyle = CalendarSectionStyle.DayView
                        Case TriFoldSectionStyle.Weekly
                            calendarSectionElement.SectionStyle = CalendarSectionStyle.WeekView
                        Case TriFoldSectionStyle.Monthly
                            calendarSectionElement.SectionStyle = CalendarSectionStyle.MonthViewSingle
                        Case TriFoldSectionStyle.Yearly
                            calendarSectionElement.SectionStyle = CalendarSectionStyle.MonthViewMulti
                        ' Any calendar style not listed above falls back to the day view.
                        Case Else
                            calendarSectionElement.SectionStyle = CalendarSectionStyle.DayView
                    End Select
                    Return calendarSectionElement

            End Select

        End Function 'CreateTriFoldSectionElement


        ''' <summary>
        ''' Stacks, for each calendar detail of the current page, an optional date header and then
        ''' an appointment block. Each one starts 3 pixels below the previous one. With no details
        ''' it returns before touching the children. For example, with Y at 10 and a header of
        ''' height 20, the header spans 10–30 and the appointments start at 33; appointments of
        ''' height 50 move the next detail to 86.
        ''' </summary>
        Private Sub PositionCalendarDetailsElements()
            Dim printControl As UltraSchedulePrintControl = TryCast(Me.Control, UltraSchedulePrintControl)
            Dim document As UltraSchedulePrintDocument = printControl.PrintDocument

            Dim bounds As Rectangle = Me.RectInsideBorders
            Dim calendarDetails As CalendarDetailItem() = document.CurrentPageCalendarDetails
            If calendarDetails Is Nothing OrElse calendarDetails.Length = 0 Then
                Return
            End If

            ' Detaching the current collection keeps its elements available in oldElements for
            ' reuse while the children list is rebuilt.
            Dim oldElements As UIElementsCollection = Me.childElementsCollection
            Me.childElementsCollection = Nothing
            Me.ChildElements.Clear()
            For Each calendarDetail As CalendarDetailItem In calendarDetails
                ' Create a DateHeaderAreaUIElement
                If calendarDetail.DateHeader IsNot Nothing Then
                    Dim dateHeaderElement As DateHeaderAreaUIElement = Nothing
                    dateHeaderElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(DateHeaderAreaUIElement), True), DateHeaderAreaUIElement)
                    If dateHeaderElement Is Nothing Then
                        dateHeaderElement = New DateHeaderAreaUIElement(Me)
                    End If
                    ' HeaderInfo is assigned every time, so a reused header element shows this
                    ' detail's header and not the one it held before.
                    dateHeaderElement.HeaderInfo = calendarDetail.DateHeader
                    dateHeaderElement.Rect = New Rectangle(bounds.X, bounds.Y, bounds.Width, calendarDetail.DateHeader.AreaHeight)
                    Me.ChildElements.Add(dateHeaderElement)
                    bounds.Height -= calendarDetail.DateHeader.AreaHeight + 3
                    ' Moves the cursor past the header plus a 3-pixel gap; the header's height
                    ' comes from the detail's DateHeader.AreaHeight.
                    bounds.Y += calendarDetail.DateHeader.AreaHeight + 3
                End If

                ' Create UIElement for each appointment added to a calendarDetail
                Dim calendarDetailAppointmentElement As CalendarDetailsAppointmentUIElement = Nothing
                calendarDetailAppointmentElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(CalendarDetailsAppointmentUIElement), True), CalendarDetailsAppointmentUIElement)
                If calendarDetailAppointmentElement Is Nothing Then
                    calendarDetailAppointmentElement = New CalendarDetailsAppointmentUIElement(Me)
                End If
                ' An appointment block is added for every detail, even one without a date header.
                calendarDetailAppointmentElement.CalendarDetail = calendarDetail
                calendarDetailAppointmentElement.Rect = New Rectangle(bounds.X, bounds.Y, bounds.Width, calendarDetail.TotalAppointmentHeight)
                Me.ChildElements.Add(calendarDetailAppointmentElement)
                bounds.Height -= calendarDetail.TotalAppointmentHeight + 3
                bounds.Y += calendarDetail.TotalAppointmentHeight + 3
            Next
        End Sub 'PositionCalendarDetailsElements


        ''' <summary>
        ''' Follows the same detach, reuse and stack pattern as the calendar details, but with a
        ''' 15-pixel gap between memos. For example, a memo of TotalHeight 40 placed at Y 0 moves
        ''' the next memo to Y 55. With no memo items the existing children are left as they are.
        ''' </summary>
        Private Sub PositionMemoItemElements()
            Dim printControl As UltraSchedulePrintControl = TryCast(Me.Control, UltraSchedulePrintControl)
            Dim document As UltraSchedulePrintDocument = printControl.PrintDocument

            Dim bounds As Rectangle = Me.RectInsideBorders
            Dim memoItems As MemoItem() = document.CurrentPageMemoItems
            If memoItems Is Nothing OrElse memoItems.Length = 0 Then
                Return
            End If

            Dim oldElements As UIElementsCollection = Me.childElementsCollection
            Me.childElementsCollection = Nothing
            Me.ChildElements.Clear()
            For Each memo As MemoItem In memoItems
                Dim item As MemoItemUIElement = Nothing
                item = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(MemoItemUIElement), True), MemoItemUIElement)
                If item Is Nothing Then
                    item = New MemoItemUIElement(Me)
                End If
                ' Initialize runs on reused elements too, so each one shows the memo it is paired
                ' with now.
                item.Initialize(memo)
                item.Rect = New Rectangle(bounds.X, bounds.Y, bounds.Width, memo.TotalHeight)
                Me.ChildElements.Add(item)
                bounds.Height -= memo.TotalHeight + 15
                bounds.Y += memo.TotalHeight + 15
            Next

        End Sub 'PositionMemoItemElements

#End Region ' Methods

#Region "Overrides"

        Public Overrides ReadOnly Property IsPrint() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property PrintColorMode() As ColorRenderMode
            Get
                ' Read from the document on every access, so a change to PrintColorStyle applies
                ' at the next render.
                Return Me.PrintDocument.PrintColorStyle
            End Get
        End Property

        ''' <summary>
        ''' Dispatches on the document's PrintStyle; the tri-fold, details and memo layouts are
        ''' handed to the private methods above.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Select Case Me.PrintDocument.PrintStyle
                Case SchedulePrintStyle.Daily, SchedulePrintStyle.Weekly, SchedulePrintStyle.Monthly, SchedulePrintStyle.Yearly
                    ' Get an existing calendarSection UIElement to reuse
                    Dim calendarSectionElement As CalendarSectionUIElement = TryCast(UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(CalendarSectionUIElement), True), CalendarSectionUIElement)
                    If calendarSectionElement Is Nothing Then
                        calendarSectionElement = New CalendarSectionUIElement(Me)
                    End If

                    Dim sectionStyle As CalendarSectionStyle
                    Select Case Me.PrintDocument.PrintStyle
                        Case SchedulePrintStyle.Daily
                            sectionStyle = CalendarSectionStyle.DayView
                        Case SchedulePrintStyle.Weekly
                            ' Weekly printing follows WeeklyLayoutStyle: DayView gives the day
                            ' view, MonthView gives a single month, and any other value gives the
                            ' week view.
                            Select Case Me.PrintDocument.WeeklyLayoutStyle
                                Case WeeklyLayoutStyle.DayView
                                    sectionStyle = CalendarSectionStyle.DayView
                                Case WeeklyLayoutStyle.MonthView
                                    sectionStyle = CalendarSectionStyle.MonthViewSingle
                                Case Else
                                    sectionStyle = CalendarSectionStyle.WeekView
                            End Select
                        Case SchedulePrintStyle.Monthly
                            sectionStyle = CalendarSectionStyle.MonthViewSingle
                        Case SchedulePrintStyle.Yearly
                            sectionStyle = CalendarSectionStyle.MonthViewMulti
                        Case Else
                            sectionStyle = CalendarSectionStyle.DayView
                    End Select

                    calendarSectionElement.SectionStyle = sectionStyle

                    Me.ChildElements.Clear()
                    Dim elementRect As Rectangle = Me.RectInsideBorders
                    ' The section keeps the inside width and top, and only its height is capped.
                    ' For example, an inside height of 900 with a maximum of 700 yields a
                    ' 700-pixel-high section at the top.
                    elementRect.Height = Math.Min(elementRect.Height, Me.PrintDocument.MaximumCalendarSectionHeight)
                    calendarSectionElement.Rect = elementRect
                    Me.ChildElements.Add(calendarSectionElement)
                Case SchedulePrintStyle.TriFold
                    Me.PositionTriFoldSections()

                Case SchedulePrintStyle.CalendarDetails
                    Me.PositionCalendarDetailsElements()

                Case SchedulePrintStyle.Memo
                    Me.PositionMemoItemElements()

                Case Else
                    ' Print styles not handled here return without clearing or repositioning the
                    ' existing children.
                    Return
            End Select

        End Sub 'PositionChildElements

#End Region ' Overrides

    End Class 'SchedulePrintControlUIElement

End Namespace
