' Lays out the calendar section of a printed schedule page: an optional date header across the
' top, then up to three notes areas and a schedule placeholder sharing the rest. SectionStyle
' picks both the placeholder type and the date header section requested from the print document,
' and the document's flags decide which areas appear. Without a placeholder the notes areas divide
' the whole space; with one they stack in a column at the left or right and the placeholder takes
' the rest. Child elements are created lazily once and reused, and 2-pixel gaps separate
' neighboring areas.
Imports System.Drawing
Imports Infragistics.Win.UltraWinSchedule

Namespace Infragistics.Win.UltraWinSchedule.Printing

    ''' <summary>
    ''' Date text element in the date header area; it starts with empty text.
    ''' </summary>
    Public Class DateHeaderAreaDateUIElement
        Inherits TextUIElement


        Public Sub New(ByVal parent As DateHeaderAreaUIElement)
            MyBase.New(parent, String.Empty)
        End Sub
    End Class

    Public Class CalendarSectionUIElement
        Inherits UIElement

        Private _dateHeaderElement As DateHeaderAreaUIElement
        Private _placeHolderElement As ScheduleControlPlaceHolderUIElement
        Private _blankNotesAreaElement As NotesAreaUIElement
        Private _linedNotesAreaElement As NotesAreaUIElement
        Private _calInfoNotesAreaElement As CalendarInfoNotesAreaUIElement

        ''' <summary>
        ''' Both fields start at DayView, and the SectionStyle setter keeps the placeholder type in
        ''' step with the style.
        ''' </summary>
        Private _sectionStyle As CalendarSectionStyle = CalendarSectionStyle.DayView
        Private placeHolderType As SchedulePlaceHolderType = SchedulePlaceHolderType.DayView

        Friend Sub New(ByVal parent As SchedulePrintControlUIElement)
            MyBase.New(parent)
        End Sub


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

        Private ReadOnly Property DateHeaderElement() As DateHeaderAreaUIElement
            Get
                If Me._dateHeaderElement Is Nothing Then
                    Me._dateHeaderElement = New DateHeaderAreaUIElement(Me)
                End If

                Return Me._dateHeaderElement
            End Get
        End Property

        Private ReadOnly Property PlaceHolderElement() As ScheduleControlPlaceHolderUIElement
            Get
                If Me._placeHolderElement Is Nothing Then
                    Me._placeHolderElement = New ScheduleControlPlaceHolderUIElement(Me, Me.placeHolderType)
                Else
                    ' The placeholder type is reapplied on every access, so a changed SectionStyle
                    ' reaches an existing placeholder at its next layout.
                    Me._placeHolderElement.PlaceHolderType = Me.placeHolderType
                End If

                Return Me._placeHolderElement
            End Get
        End Property


        Friend Property SectionStyle() As CalendarSectionStyle
            Get
                Return Me._sectionStyle
            End Get
            Set(ByVal value As CalendarSectionStyle)
                ' Setting the same style does nothing. Each of the four styles maps to the
                ' placeholder type of the same name; any other value changes the style but keeps
                ' the previous placeholder type.
                If value = Me._sectionStyle Then
                    Return
                End If

                Me._sectionStyle = value

                Select Case value
                    Case CalendarSectionStyle.DayView
                        Me.placeHolderType = SchedulePlaceHolderType.DayView
                    Case CalendarSectionStyle.WeekView
                        Me.placeHolderType = SchedulePlaceHolderType.WeekView
                    Case CalendarSectionStyle.MonthViewSingle
                        Me.placeHolderType = SchedulePlaceHolderType.MonthViewSingle
                    Case CalendarSectionStyle.MonthViewMulti
                        Me.placeHolderType = SchedulePlaceHolderType.MonthViewMulti
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Two NotesAreaUIElement instances are kept: this one with DrawLines False and the lined
        ''' one with DrawLines True.
        ''' </summary>
        Private ReadOnly Property BlankNotesAreaElement() As NotesAreaUIElement
            Get
                If Me._blankNotesAreaElement Is Nothing Then
                    Me._blankNotesAreaElement = New NotesAreaUIElement(Me)
                    Me._blankNotesAreaElement.DrawLines = False
                End If

                Return Me._blankNotesAreaElement
            End Get
        End Property

        Private ReadOnly Property LinedNotesAreaElement() As NotesAreaUIElement
            Get
                If Me._linedNotesAreaElement Is Nothing Then
                    Me._linedNotesAreaElement = New NotesAreaUIElement(Me)
                    Me._linedNotesAreaElement.DrawLines = True
                End If

                Return Me._linedNotesAreaElement
            End Get
        End Property

        Private ReadOnly Property CalInfoNotesAreaElement() As CalendarInfoNotesAreaUIElement
            Get
                If Me._calInfoNotesAreaElement Is Nothing Then
                    Me._calInfoNotesAreaElement = New CalendarInfoNotesAreaUIElement(Me)
                End If

                Return Me._calInfoNotesAreaElement
            End Get
        End Property

        Private Function GetDateHeaderInfo(ByVal document As UltraSchedulePrintDocument) As DateHeaderInfo
            Dim dateHeaderSection As DateHeaderSection
            ' Day, week and single-month styles ask for daily, weekly and monthly headers,
            ' multi-month asks for yearly, and anything else falls back to daily.
            Select Case Me.SectionStyle
                Case CalendarSectionStyle.DayView
                    dateHeaderSection = DateHeaderSection.Daily
                Case CalendarSectionStyle.WeekView
                    dateHeaderSection = DateHeaderSection.Weekly
                Case CalendarSectionStyle.MonthViewSingle
                    dateHeaderSection = DateHeaderSection.Monthly
                Case CalendarSectionStyle.MonthViewMulti
                    dateHeaderSection = DateHeaderSection.Yearly
                Case Else
                    dateHeaderSection = DateHeaderSection.Daily
            End Select

            Return document.GetDateHeaderInfo(dateHeaderSection)
        End Function

        Protected Overrides Sub PositionChildElements()
            Dim clientRect As Rectangle = Me.RectInsideBorders
            Dim document As UltraSchedulePrintDocument = Me.PrintDocument

            Me.ChildElements.Clear()

            ' An empty section ends up with no children at all.
            If clientRect.Height <= 0 OrElse clientRect.Width <= 0 Then
                Exit Sub
            End If

            If document.IncludeDateHeaderArea Then
                ' Get the date header element and it's info
                Dim headerElement As DateHeaderAreaUIElement = Me.DateHeaderElement
                Dim headerInfo As DateHeaderInfo = Me.GetDateHeaderInfo(document)
                headerElement.HeaderInfo = headerInfo

                ' The header takes its info's AreaHeight and the rest of the section starts 2
                ' pixels below it; if nothing is left, the method stops before the notes and
                ' placeholder.
                Dim dateHeaderHeight As Integer = headerInfo.AreaHeight

                headerElement.Rect = New Rectangle(clientRect.X, clientRect.Y, clientRect.Width, dateHeaderHeight)
                clientRect.Height -= dateHeaderHeight + 2
                clientRect.Y += dateHeaderHeight + 2

                Me.ChildElements.Add(headerElement)

                If clientRect.Height <= 0 OrElse clientRect.Width <= 0 Then
                    Exit Sub
                End If
            End If

            Dim displayPlaceHolder As Boolean = document.DisplaySchedulePlaceHolderInCalendarSection

            If document.DoesCalendarSectionDisplayNotes Then
                Dim displayLinedNotes As Boolean = document.DisplayLinedNotesInCalendarSection
                Dim displayBlankNotes As Boolean = document.DisplayBlankNotesInCalendarSection
                Dim displayCalInfoNotes As Boolean = document.DisplayCalInfoNotesInCalendarSection

                ' Counts the enabled notes areas; with none, all remaining space goes to the
                ' placeholder if it is shown.
                Dim notesCount As Integer = If(displayLinedNotes, 1, 0)
                If displayBlankNotes Then notesCount += 1


                If displayCalInfoNotes Then notesCount += 1

                If notesCount > 0 Then

                    ' If we don't display the place holder, then we can use the entire area for notes
                    If Not displayPlaceHolder Then
                        If notesCount = 1 Then
                            Dim element As UIElement

                            If displayBlankNotes Then
                                ' We are already ensure the blank note area AND the place holder
                                ' won't be shown at the same time, so we can use the blank notes
                                ' area
                                element = Me.BlankNotesAreaElement
                            ElseIf displayLinedNotes Then
                                element = Me.LinedNotesAreaElement
                            Else ' displayCalInfoNotes (must be true)
                                element = Me.CalInfoNotesAreaElement
                            End If

                            element.Rect = clientRect
                            Me.ChildElements.Add(element)
                        ElseIf notesCount = 2 Then
                            ' Two areas stack vertically with a 2-pixel gap; leftClientRect is the
                            ' upper part and rightClientRect the lower. The upper part gets half
                            ' rounded down: for a height of 101, clientHeight is 99, the upper
                            ' part 49, and the lower part starts 51 below the top with height 50.
                            Dim clientHeight As Integer = clientRect.Height - 2

                            ' Get the two rects independent of the notes alignment property
                            Dim leftClientRect As Rectangle = clientRect
                            leftClientRect.Height = clientHeight \ 2
                            Dim rightClientRect As New Rectangle(clientRect.Left, leftClientRect.Bottom + 2, clientRect.Width, clientHeight - leftClientRect.Height)

                            ' Areas take the upper rect first in the order calendar info, blank,
                            ' lined, so whichever two are enabled fill upper then lower.
                            Dim useLeftRect As Boolean = True

                            ' NOTE: Since there are two note areas displayed, then the place holder should
                            ' not be displayed

                            If displayCalInfoNotes Then
                                Me.CalInfoNotesAreaElement.Rect = If(useLeftRect, leftClientRect, rightClientRect)
                                Me.ChildElements.Add(Me.CalInfoNotesAreaElement)
                                useLeftRect = False
                            End If

                            If displayBlankNotes Then
                                Me.BlankNotesAreaElement.Rect = If(useLeftRect, leftClientRect, rightClientRect)
                                Me.ChildElements.Add(Me.BlankNotesAreaElement)
                                useLeftRect = False
                            End If

                            If displayLinedNotes Then
                                Me.LinedNotesAreaElement.Rect = If(useLeftRect, leftClientRect, rightClientRect)
                                Me.ChildElements.Add(Me.LinedNotesAreaElement)
                            End If
                        ElseIf notesCount = 3 Then
                            ' NOTE: Since there are three note areas being displayed, this means
                            ' that an place holder cannot be displayed at the same time, so we don't
                            ' have to check that here. Also since this condition is only true when
                            ' all three note areas are being displayed, we know all three areas(blank
                            ' note, lined note and calendar info) will be displayed. Lastly, they
                            ' CalInfoNotesAreaElement should span the entire width of the calendar 
                            ' section.

                            ' Perform work to find each of the positions for the note areas
                            Dim clientHeight As Integer = clientRect.Height - 2

                            ' Height splits as in the two-area case, then the upper half splits
                            ' into two columns with a 2-pixel gap. For a width of 200, notesWidth
                            ' is 198, the blank area gets 99 at the left and the lined area starts
                            ' 101 in with the other 99; an odd leftover pixel goes to the lined
                            ' area.
                            Dim topClientRect As Rectangle = clientRect
                            ' NOTE: Integer divide is used so we don't get problems like 1.5, etc...
                            topClientRect.Height = clientHeight \ 2

                            Dim bottomClientRect As New Rectangle(clientRect.Left, topClientRect.Bottom + 2, clientRect.Width, clientHeight - topClientRect.Height)

                            ' Setup the notes position
                            Dim notesWidth As Integer = topClientRect.Width - 2
                            ' NOTE: Integer divide is used so we don't get problems like 1.5, etc...
                            Dim notesHalfWidth As Integer = notesWidth \ 2

                            Me.BlankNotesAreaElement.Rect = New Rectangle(topClientRect.Left, topClientRect.Top, notesHalfWidth, topClientRect.Height)
                            Me.ChildElements.Add(Me.BlankNotesAreaElement)

                            Me.LinedNotesAreaElement.Rect = New Rectangle(topClientRect.Left + notesHalfWidth + 2, topClientRect.Top, notesWidth - notesHalfWidth, topClientRect.Height)
                            Me.ChildElements.Add(Me.LinedNotesAreaElement)

                            Me.CalInfoNotesAreaElement.Rect = bottomClientRect
                            Me.ChildElements.Add(Me.CalInfoNotesAreaElement)

                        End If
                    Else ' (if)displayPlaceHolder = true
                        ' NOTE: Since we are displaying a place holder and > 0 notes,
                        ' we need to offset the clip rect, but if there are 2 or three notes displayed,
                        ' we need to arrange them in columns adjacent to the place holder
                        Dim notesSectionHAlign As HAlign = document.NotesSectionAlignmentInPage
                        ' The document gives the notes column width for the current width; the
                        ' column sits at the left edge for Left alignment and against the right
                        ' edge for any other alignment.
                        Dim notesWidth As Integer = document.GetNotesSectionWidth(clientRect.Width)

                        ' The column height minus the 2-pixel gaps is divided evenly and the last
                        ' area shown takes the remainder. For a height of 101 and three areas,
                        ' notesHeight is 97 and each part 32; after two areas 33 is left, so the
                        ' third gets 33.
                        Dim notesHeight As Integer = clientRect.Height - ((notesCount - 1) * 2)
                        Dim noteHeight As Integer = notesHeight \ notesCount

                        ' Setup a few notes layout variables
                        Dim remainingNotes As Integer = notesCount
                        Dim notesX As Integer = If(notesSectionHAlign = HAlign.Left, clientRect.Left, clientRect.Right - notesWidth)
                        Dim notesY As Integer = clientRect.Top

                        If displayCalInfoNotes Then
                            Me.CalInfoNotesAreaElement.Rect = New Rectangle(notesX, notesY, notesWidth, noteHeight)
                            Me.ChildElements.Add(Me.CalInfoNotesAreaElement)

                            remainingNotes -= 1
                            notesHeight -= noteHeight
                            notesY += noteHeight + 2

                            If remainingNotes = 1 Then
                                noteHeight = notesHeight
                            End If
                        End If

                        If displayBlankNotes Then
                            Me.BlankNotesAreaElement.Rect = New Rectangle(notesX, notesY, notesWidth, noteHeight)
                            Me.ChildElements.Add(Me.BlankNotesAreaElement)

                            remainingNotes -= 1
                            notesHeight -= noteHeight
                            notesY += noteHeight + 2

                            If remainingNotes = 1 Then
                                noteHeight = notesHeight
                            End If
                        End If

                        If displayLinedNotes Then
                            Me.LinedNotesAreaElement.Rect = New Rectangle(notesX, notesY, notesWidth, noteHeight)
                            Me.ChildElements.Add(Me.LinedNotesAreaElement)

                            remainingNotes -= 1
                            notesHeight -= noteHeight
                        End If

                        ' The placeholder gives up the column width plus 3 pixels; only
                        ' left-aligned notes also move its X, since right-aligned notes take space
                        ' from the right edge.
                        clientRect.Width -= notesWidth + 2 + 1

                        If notesSectionHAlign = HAlign.Left Then
                            clientRect.X += notesWidth + 2 + 1
                        End If
                    End If
                End If
            End If

            ' The placeholder gets whatever clientRect is left after the header and any notes
            ' column.
            If displayPlaceHolder Then
                Dim placeHolder As ScheduleControlPlaceHolderUIElement = Me.PlaceHolderElement
                placeHolder.Rect = clientRect
                Me.ChildElements.Add(placeHolder)
            End If
        End Sub
    End Class

End Namespace
