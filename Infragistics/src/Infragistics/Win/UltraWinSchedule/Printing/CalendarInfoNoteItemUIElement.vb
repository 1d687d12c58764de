' Builds the calendar info notes area of a printed page: a header line followed by one single-line
' entry per note in the page's date range for the page's owners, stacked until the area runs out
' of height. Each note is measured with the print document's measurement graphics and its own font
' when one is set, and note elements from the previous layout are reused where possible. Each
' entry keeps its Note as primary context, on which its appearance resolution and Initialize rely,
' and draws a solid border on its bottom side only.
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinSchedule

Namespace Infragistics.Win.UltraWinSchedule.Printing
    Public Class CalendarInfoNoteItemUIElement

        Inherits TextUIElement

        ''' <summary>
        ''' The note's description is the initial text; Initialize then records the note and sets
        ''' the text again.
        ''' </summary>
        Public Sub New(ByVal parent As UIElement, ByVal note As Note)
            MyBase.New(parent, note.Description)

            Me.Initialize(note)
        End Sub

        ''' <summary>
        ''' Rebinds an element to another note, which lets the notes area reuse existing elements
        ''' instead of creating new ones.
        ''' </summary>
        Friend Overloads Sub Initialize(ByVal note As Note)
            Me.PrimaryContext = note
            Me.Text = note.Description
        End Sub

        ''' <summary>
        ''' Appearance is resolved for the note held in PrimaryContext; when the element is not
        ''' hosted in a print control nothing is resolved.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            Dim printControl As UltraSchedulePrintControl = TryCast(Me.Control, UltraSchedulePrintControl)
            If printControl IsNot Nothing Then
                printControl.PrintDocument.ResolveNoteAppearance(TryCast(Me.PrimaryContext, Note), appearance, requestedProps)
            End If
        End Sub

        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Solid
            End Get
        End Property

        Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
            Get
                ' Only the bottom edge is drawn, so stacked notes are separated by a single line.
                Return Border3DSide.Bottom
            End Get
        End Property

        Protected Overrides ReadOnly Property DrawsBackColor() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    Public Class CalendarInfoNotesAreaUIElement
        Inherits UIElement

        ''' <summary>
        ''' Vertical gap in pixels added after each note entry.
        ''' </summary>
        Private Const InterNoteSpacingY As Integer = 2

        Private Const NoteBorderHeight As Integer = 1

        Private _textElement As TextUIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub


        Private ReadOnly Property PrintControl() As UltraSchedulePrintControl
            Get
                Return TryCast(Me.Control, UltraSchedulePrintControl)
            End Get
        End Property

        ''' <summary>
        ''' Header element created once, with its text taken from the localized notes area header
        ''' resource.
        ''' </summary>
        Private ReadOnly Property TextElement() As TextUIElement
            Get
                If Me._textElement Is Nothing Then
                    Me._textElement = New NotesAreaHeaderUIElement(Me, SR.GetString("PrintCalendarInfoNotesAreaHeader"))
                End If

                Return Me._textElement
            End Get
        End Property


        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Solid
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            Me.PrintControl.PrintDocument.ResolveCalendarInfoNotesAreaAppearance(appearance, requestedProps)
        End Sub

        Protected Overrides Sub PositionChildElements()
            Dim scheduleControl As UltraSchedulePrintControl = Me.PrintControl
            If scheduleControl Is Nothing Then
                Exit Sub
            End If

            Dim printDocument As UltraSchedulePrintDocument = scheduleControl.PrintDocument

            ' Get needed values from the print doc
            Dim dateStart As DateTime = printDocument.PageStartDate
            Dim dateEnd As DateTime = printDocument.PageEndDate
            Dim owners() As Owner = printDocument.OwnersInPage

            Dim clientRect As Rectangle = Me.RectInsideBorders

            ' When there is no room the method returns before clearing, so children from an
            ' earlier layout stay in place.
            If clientRect.Height <= 0 OrElse clientRect.Width <= 0 Then
                Exit Sub
            End If

            ' The previous children are kept in oldCols and detached, so note elements can be
            ' pulled out of it and reused by ExtractExistingElement below.
            Dim oldCols As UIElementsCollection = Me.childElementsCollection
            Me.childElementsCollection = Nothing

            Me.ChildElements.Clear()

            ' Get the graphics object
            Dim graphics As Graphics = printDocument.GetMeasurementGraphics()

            ' Setup the text element
            Dim lineHeight As Integer = System.Drawing.Size.Ceiling(DrawUtility.MeasureString(graphics, "Wj", scheduleControl.Font)).Height
            ' Header height is one line of the control's font as measured for "Wj", plus this one
            ' pixel.
            lineHeight += 1

            Dim headerRect As New Rectangle(clientRect.Left, clientRect.Top, clientRect.Width, lineHeight)
            Me.TextElement.Rect = headerRect
            Me.ChildElements.Add(Me.TextElement)

            clientRect.Y += headerRect.Height
            clientRect.Height -= headerRect.Height

            ' Get the note subset
            Dim notes As NotesSubsetCollection
            ' Notes between the page's start and end dates for the page's owners; with none, or no
            ' height left under the header, only the header is shown.
            notes = printDocument.CalendarInfo.GetNotesInRange(dateStart, dateEnd, owners)

            ' If no notes, then there's nothing more to display
            If notes.Count = 0 OrElse clientRect.Height <= 0 Then
                Exit Sub
            End If

            Dim look As UltraCalendarLook = printDocument.CalendarLook
            Dim defaultFont As Font = printDocument.NoteFont
            Dim stringFormat As New StringFormat(StringFormatFlags.NoWrap)

            ' Setup vars used while enumerating notes
            Dim currentNoteDate As DateTime = DateTime.MinValue
            ' Day visibility is recomputed only when the date differs from the previous note's, so
            ' consecutive notes on one date reuse the result; notes on hidden days of the week are
            ' skipped.
            Dim isNoteAllowed As Boolean = False
            Dim hasCustomFont As Boolean, noteFont As Font
            Dim noteAppearance As AppearanceData, noteAppearanceFlags As AppearancePropFlags

            Dim noteSize As Size, noteElement As CalendarInfoNoteItemUIElement

            ' Populate any notes that fit in the clientRect
            For Each note As Note In notes
                ' Check to see if this is the beginning of a new note
                If note.[Date] <> currentNoteDate Then
                    currentNoteDate = note.[Date]

                    ' We don't want to display notes associated with cells that 
                    ' are hidden.
                    '
                    isNoteAllowed = printDocument.IsDayOfWeekVisible(note.[Date].DayOfWeek)
                End If

                ' If the note is not allowed, then skip to the next note
                If Not isNoteAllowed Then
                    Continue For
                End If

                ' Get the font for the note item
                hasCustomFont = note.HasAppearance AndAlso note.Appearance.HasFontData
                noteFont = Nothing

                If hasCustomFont Then
                    noteAppearance = New AppearanceData()
                    noteAppearanceFlags = AppearancePropFlags.FontData
                    look.ResolveNoteAppearance(note, noteAppearance, noteAppearanceFlags, False, True)
                    noteFont = noteAppearance.CreateFont(defaultFont)
                End If

                ' Ensure a font object
                If noteFont Is Nothing Then
                    noteFont = defaultFont
                End If

                ' Get the size of the note item
                noteSize = System.Drawing.Size.Ceiling(DrawUtility.MeasureString(graphics, note.Description, noteFont, clientRect.Width, stringFormat))
                ' The note is measured at the area's width with NoWrap, and its height gets this
                ' one extra pixel.
                noteSize.Height += 1

                ' Add the UI element
                noteElement = TryCast(UIElement.ExtractExistingElement(oldCols, GetType(CalendarInfoNoteItemUIElement), True), CalendarInfoNoteItemUIElement)

                ' An element taken from the old collection is rebound to this note; only when none
                ' is left is a new one built.
                If noteElement Is Nothing Then
                    noteElement = New CalendarInfoNoteItemUIElement(Me, note)
                Else
                    noteElement.Initialize(note)
                End If

                ' Entries are forced to one unwrapped line, matching the NoWrap measurement.
                noteElement.MultiLine = False
                noteElement.WrapText = False
                noteElement.Rect = New Rectangle(clientRect.X, clientRect.Y, clientRect.Width, noteSize.Height)
                Me.ChildElements.Add(noteElement)

                ' Each entry moves the top down by its height plus InterNoteSpacingY. The room
                ' test runs after the entry is added, so the last entry can be taller than the
                ' space left: with 30 pixels left and notes 15 high, the first leaves 13, the
                ' second is still placed and leaves -4, and the loop stops.
                clientRect.Height -= noteSize.Height + InterNoteSpacingY
                clientRect.Y += noteSize.Height + InterNoteSpacingY

                ' If the note was using it's own font, then dispose the new font object
                If noteFont IsNot defaultFont Then
                    ' Only a font created for this note is disposed; the shared NoteFont is left
                    ' alone.
                    noteFont.Dispose()
                End If

                ' If there is no more room in the area, then exit the loop
                If clientRect.Height <= 0 Then
                    Exit For
                End If
            Next note

            If stringFormat IsNot Nothing Then
                stringFormat.Dispose()
            End If
        End Sub
    End Class
End Namespace
