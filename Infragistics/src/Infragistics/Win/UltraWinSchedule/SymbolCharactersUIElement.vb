Imports System
Imports System.Drawing
Imports System.Drawing.Imaging

Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinSchedule
	''' <summary>
	''' Provides the ability to draw a sequence of characters.  Symbol representations are used to represent aspects.
	''' </summary>
    ''' <remarks>
    ''' <para class="note">
    ''' <b>Note:</b> This element is only used to draw the various symbols. Usually, user need not worry about
    ''' drawing the symbols but will use the <see cref="SymbolCharactersUIElement"/> indirectly through <see cref="UltraMonthViewSingleBase"/> 
    ''' or <see cref="UltraDayView"/> which are UI elements used by the <see cref="UltraCalendarInfo"/>.
    ''' </para>
    ''' </remarks>
	Public Class SymbolCharactersUIElement
		Inherits Infragistics.Win.UIElement
#Region "MemberVars"
		''' <summary>
		''' Set when the element is built from an appointment, and Nothing when it is built from
		''' explicit characters. In that case the image path, which dereferences it, cannot run.
		''' </summary>
		Private _appointment As Appointment = Nothing
		Private symbolCharacters As Char() = Nothing
		''' <summary>
		''' Caches the control's font check for this element; Default means the control has not yet
		''' been asked.
		''' </summary>
		Private _isMSOutlookFontAvailable As DefaultableBoolean = DefaultableBoolean.Default
        ''' <summary>
        ''' Sets the shared colors used by AdjustColors. Black pixels in the symbol images take the
        ''' resolved fore color, and magenta pixels become transparent.
        ''' </summary>
        Shared Sub New()
            FOREGROUND_COLOR = Color.Black
            TRANSPARENT_COLOR = Color.Magenta
        End Sub
#End Region

#Region "Construction/Destruction"
		''' <summary>
		''' Initializes a new SymbolCharactersUIElement
		''' </summary>
		''' <param name="parent">The parent item</param>
		''' <param name="appointment">The appointment</param>
		Public Sub New(ByVal parent As UIElement, ByVal appointment As Appointment)
			MyBase.New(parent)
			Me.Initialize(appointment, Nothing)
		End Sub

		''' <summary>
		''' Initializes a new SymbolCharactersUIElement
		''' </summary>
		''' <param name="parent">The parent item</param>
		''' <param name="symbolCharacters">An array of symbol characters</param>
		Public Sub New(ByVal parent As UIElement, ByVal symbolCharacters As Char())
			MyBase.New(parent)
			Me.Initialize(Nothing, symbolCharacters)
		End Sub
#End Region 'Construction/Destruction

#Region "Private/Internal Methods"

#Region "Initialize"
		''' <summary>
		''' Initializes the element
		''' </summary>
		''' <param name="appointment">The appointment</param>
		''' <param name="symbolCharacters">An array of symbol characters</param>
		Friend Sub Initialize(ByVal appointment As Appointment, ByVal symbolCharacters As Char())
			Me._appointment = appointment
			Me.symbolCharacters = symbolCharacters
		End Sub
#End Region 'Initialize

#Region "InitAppearance"
		''' <summary>
		''' Initializes appearance information for the control.
		''' </summary>
		''' <param name="appearance">AppearanceData object that will have property values assigned to override the control settings</param>
		''' <param name="requestedProps">Flags used to limit which properties should be resolved</param>
		Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
			' Clearing a flag marks that property as already supplied, so later appearance
			' resolution keeps this font name and vertical alignment.
			appearance.FontData.Name = "MS Outlook"

			requestedProps = requestedProps And Not AppearancePropFlags.FontName

			' 1.54 use middle for TextVAlign to appear more like outlook
			appearance.TextVAlign = Infragistics.Win.VAlign.Middle

			requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
		End Sub
#End Region 'InitAppearance

#End Region 'Private/Internal Methods

#Region "Protected Properties/Methods/Events"

#Region "< Overridden >"

#Region "BorderStyle"
		''' <summary>
		''' BorderStyle - Determines the type of border for the element
		''' </summary>
		Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
			Get
				Return Infragistics.Win.UIElementBorderStyle.None
			End Get
		End Property
#End Region 'BorderStyle

#Region "ClipChildren"
		''' <summary>
		''' ClipChildren - Determines if child elements are clipped 
		''' </summary>
		Protected Overrides ReadOnly Property ClipChildren() As Boolean
			Get
				Return True
			End Get
		End Property
#End Region 'ClipChildren

#Region "PositionChildElements"
		''' <summary>
		''' Responsible for sizing and positioning the child elements.
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			' Taken before the collection is reset, so the old ImageUIElements can be pulled out
			' and reused below.
			Dim existingElements As Infragistics.Win.UIElementsCollection = Me.ChildElements

			' not sure if the ChildElementsCollection collection get calls InitChildElementsCollection
			If Nothing IsNot Me.childElementsCollection Then
				' reset the collection
				Me.childElementsCollection = Nothing
			End If

			' With the font available, the symbols are glyphs drawn as text, and the TextUIElement
			' is rebuilt on every pass.
			If Me.IsMSOutlookFontAvailable Then
				Dim element As New TextUIElement(Me, Me.SymbolCharactersResolved)
				element.Rect = Me.Rect
				' Support for multiline elements.
				element.WrapText = True
				element.MultiLine = True
				Me.ChildElements.Add(element)

			Else
				' the first character is always the reminder.
				' the second character, if present, will tell us if the appointment
				' is a recurrence/meeting/varaince.

				' the maximum size of an appointment is 12 x 36.
				' the reminder symbol is 12 x 11.
				' the recurrence symbol is 12 x 11.
				' the variance symbol is 11 x 10.

				' If all symbol elements are present if the element is not as tall 
				' as 32 pixels the work the best.
				' If any combination of two symbols are preset the appointment needs 
				' to be 23 pixels tall without overlapp.

				' 1. in my opinion the best course of action is to always try to make
				' all the symbols visible and overlapp them if necessary.
				' 2. if the appointment is too small only the reminder symbol will be shown.

				Dim bounds As Rectangle = Me.RectInsideBorders

				' The image path requires an appointment and an UltraScheduleControlBase; if
				' either is Nothing, the accesses below throw.
				Dim scheduleControl As UltraScheduleControlBase = TryCast(Me.Control, UltraScheduleControlBase)
				Dim reminder As Image = (If(Me._appointment.HasReminder AndAlso Me._appointment.Reminder.Enabled, scheduleControl.ReminderSymbol, Nothing))
				Dim recurrence As Image = Nothing
				' Recurrence and variance share one slot; a variance shows only when the
				' appointment has a recurring root.
				If Me._appointment.RecurringAppointmentRoot IsNot Nothing Then
					If Me._appointment.IsVariance Then
						recurrence = scheduleControl.VarianceSymbol
					Else
						recurrence = scheduleControl.RecurrenceSymbol
					End If
				End If

				Dim reminderElement As ImageUIElement = Nothing
				Dim recurrenceElement As ImageUIElement = Nothing

				If reminder IsNot Nothing Then
					' Each call removes one existing ImageUIElement, so the reminder takes the
					' first one found and the recurrence takes the next.
					reminderElement = TryCast(Infragistics.Win.UIElement.ExtractExistingElement(existingElements, GetType(ImageUIElement), True), ImageUIElement)
					If reminderElement Is Nothing Then
						reminderElement = New ImageUIElement(Me, reminder)
					Else
						reminderElement.Image = reminder
					End If
				End If

				If recurrence IsNot Nothing Then
					recurrenceElement = TryCast(Infragistics.Win.UIElement.ExtractExistingElement(existingElements, GetType(ImageUIElement), True), ImageUIElement)
					If recurrenceElement Is Nothing Then
						recurrenceElement = New ImageUIElement(Me, recurrence)
					Else
						recurrenceElement.Image = recurrence
					End If
				End If

				Dim reminderHeight As Integer = (If(reminder IsNot Nothing, reminder.Height, 0))
				Dim recurrenceHeight As Integer = (If(recurrence IsNot Nothing, recurrence.Height, 0))

				Dim symbolRect As Rectangle = bounds

				' can we draw both elements side by side
				If reminderHeight + recurrenceHeight <= bounds.Height Then
					' reminderSymbol goes at top
					If reminderElement IsNot Nothing Then
						' The reminder element gets the whole remaining rectangle; the offsets
						' below keep the recurrence clear of it.
						reminderElement.Rect = symbolRect
						Me.ChildElements.Add(reminderElement)
						symbolRect.Y += reminder.Height
						symbolRect.Height -= reminder.Height
					End If
				Else
					' reminderSymbol goes at left                    
					' there is no recurrence symbol that is wide enough to fit
					' position horizontally if necessary.   
					If reminderElement IsNot Nothing Then
						reminderElement.Rect = symbolRect
						Me.ChildElements.Add(reminderElement)
						symbolRect.X += reminder.Width
						symbolRect.Width -= reminder.Width
					End If
				End If

				If recurrenceElement IsNot Nothing Then
					recurrenceElement.Rect = symbolRect
					Me.ChildElements.Add(recurrenceElement)
				End If

				If reminderElement IsNot Nothing OrElse recurrenceElement IsNot Nothing Then
					Dim symbolForeColor As Color = Me.ForeColor
					If reminderElement IsNot Nothing Then
						AdjustColors(reminderElement, symbolForeColor)
					End If

					If recurrenceElement IsNot Nothing Then
						AdjustColors(recurrenceElement, symbolForeColor)
					End If
				End If
			End If
		End Sub
#End Region 'PositionChildElements

#End Region 'Methods

#Region "< Added >"

#Region "SymbolCharactersResolved"
		''' <summary>
		''' Returns or sets a resolved array of symbol characters
		''' </summary>
		Private ReadOnly Property SymbolCharactersResolved() As String
			' symbolCharacters argument can be passed from outside.
			Get
				Dim symbolCharacters As String = String.Empty

				' Explicit characters take precedence over the appointment; an empty array gives
				' an empty string.
				If Me.symbolCharacters IsNot Nothing Then
					symbolCharacters = New String(Me.symbolCharacters)
                    Return If(symbolCharacters.Length = 0, String.Empty, symbolCharacters)
                Else
					If Me._appointment IsNot Nothing Then
						' determine the correct symbols to display.
						' the first character is always the reminder.
						' the second character, if present, will tell us if the appointment
						' is a recurrence/meeting/varaince.

						Dim hasReminderSymbol As Boolean = Me._appointment.HasReminder AndAlso Me._appointment.Reminder.Enabled
						Dim hasRecurrenceOrMeetingSymbol As Boolean = Me._appointment.RecurringAppointmentRoot IsNot Nothing
						Dim hasVarianceSymbol As Boolean = Me._appointment.IsVariance

						' The reminder comes first, and a variance replaces the recurrence
						' character. Unlike the image path, the variance character does not depend
						' on RecurringAppointmentRoot.
						If hasReminderSymbol Then
							symbolCharacters &= SymbolCharactersUIElement.REMINDER_CHARACTER
						End If

						If hasVarianceSymbol Then
							symbolCharacters &= SymbolCharactersUIElement.VARIANCE_CHARACTER
						ElseIf hasRecurrenceOrMeetingSymbol Then
							symbolCharacters &= SymbolCharactersUIElement.RECURRENCE_CHARACTER
						End If

                        Return If(symbolCharacters.Length = 0, String.Empty, symbolCharacters)
                    End If
				End If

				Return symbolCharacters
			End Get
		End Property
#End Region 'SymbolCharactersResolved

#Region "IsMSOutlookFontAvailable"
		''' <summary>
		''' Indicates whether the MS Outlook font is available.
		''' </summary>
		Private ReadOnly Property IsMSOutlookFontAvailable() As Boolean
			Get
				If Me._isMSOutlookFontAvailable = DefaultableBoolean.[Default] Then
					Dim scheduleControl As UltraScheduleControlBase = TryCast(Me.Control, UltraScheduleControlBase)
					' Requires an UltraScheduleControlBase; TryCast yields Nothing for any other
					' control, and the next access throws.
					Me._isMSOutlookFontAvailable = If(scheduleControl.IsMSOutlookFontAvailable, DefaultableBoolean.[True], DefaultableBoolean.[False])
				End If

                Return If(Me._isMSOutlookFontAvailable = DefaultableBoolean.[True], True, False)
            End Get
		End Property
#End Region 'IsMSOutlookFontAvailable

#Region "ForeColor"
		''' <summary>
		''' Resolves the font color
		''' </summary>
		Private ReadOnly Property ForeColor() As Color
			Get
				Dim appearance As New AppearanceData()
				Dim requestedProps As AppearancePropFlags = Infragistics.Win.AppearancePropFlags.ForeColor Or Infragistics.Win.AppearancePropFlags.ForeColorDisabled
				Me.InitAppearance(appearance, requestedProps)

				Dim dayView As UltraDayView = TryCast(Me.Control, UltraDayView)
				Dim monthViewBase As UltraMonthViewSingleBase = TryCast(Me.Control, UltraMonthViewSingleBase)
				' Any control other than UltraDayView is treated as UltraMonthViewSingleBase; a
				' control of neither type throws here.
				If dayView IsNot Nothing Then
					dayView.ResolveAppointmentAppearance(Me._appointment, appearance, requestedProps)
				Else
					monthViewBase.ResolveAppointmentAppearance(Me._appointment, appearance, requestedProps)
				End If

				If Me.Enabled Then
                    ' A Color.Empty result falls back to WindowText when enabled and to
                    ' ControlDark when disabled.
                    Return If(appearance.ForeColor <> System.Drawing.Color.Empty, appearance.ForeColor, SystemColors.WindowText)
                Else
                    Return If(appearance.ForeColorDisabled <> System.Drawing.Color.Empty, appearance.ForeColorDisabled, SystemColors.ControlDark)
                End If
            End Get
		End Property
#End Region 'ForeColor

#Region "GetSize()"
		''' <summary>
		''' Gets the size required to display the element 
		''' </summary>
		''' <returns>The width and height required to display the element</returns>
		Public Function GetSize() As Size
			Return Me.GetSize(0)
		End Function

		''' <summary>
		''' Gets the size required to display the element 
		''' </summary>
		''' <param name="maxHeight">The maximum height constraint.</param>
		''' <returns>The width and height required to display the element</returns>
		Public Function GetSize(ByVal maxHeight As Integer) As Size
			If Me.Control Is Nothing Then
				Return Size.Empty
			End If

			Dim scheduleControl As UltraScheduleControlBase = TryCast(Me.Control, UltraScheduleControlBase)

			If Me.IsMSOutlookFontAvailable Then
				Dim text As String = Me.SymbolCharactersResolved

				If text.Length = 0 Then
					Return Size.Empty
				End If

				Dim symbolFont As Font = scheduleControl.Font

				Dim fontNormal As Font = Nothing
				Dim appearance As New AppearanceData()
				Dim requestedProps As AppearancePropFlags = Infragistics.Win.AppearancePropFlags.FontData
				Me.InitAppearance(appearance, requestedProps)
				If appearance.HasFontData Then
					appearance.FontData.Name = "MS Outlook"
					fontNormal = appearance.CreateFont(symbolFont)
					' Only a font created here is disposed at the end; the control's own font
					' stays owned by the control.
					If fontNormal IsNot Nothing Then
						symbolFont = fontNormal
					End If
				End If

				Dim cachedGraphics As Graphics = DrawUtility.GetCachedGraphics(scheduleControl)
				Dim resultSize As Size = Size.Empty

				' A maxHeight of 0 or less means no constraint, so all symbols go on one line.
				If 0 < maxHeight Then
					' The widest single glyph, rounded up, becomes the column width.
					Dim characterWidth As Integer = 0

					Dim i As Integer = 0
					While i < text.Length
						Dim str As String = text(i).ToString()
						Dim sizeWidth As Integer = CInt(Math.Ceiling(CDbl(DrawUtility.MeasureString(cachedGraphics, str, symbolFont).Width)))

						characterWidth = Math.Max(characterWidth, sizeWidth)
						i += 1
					End While

					Dim height As Integer = maxHeight
					Dim j As Integer = 1
					' Tries widths of 1, 2, and more glyph widths and keeps the first whose
					' wrapped height fits maxHeight. With three glyphs, if one column is too tall
					' but two columns fit, the width becomes twice the widest glyph.
					While j <= text.Length
						height = CInt(Math.Ceiling(CDbl(DrawUtility.MeasureString(cachedGraphics, text, symbolFont, characterWidth * j).Height)))

						If height <= maxHeight Then
							characterWidth *= j
							Exit While
						End If
						j += 1
					End While

					resultSize = New Size(characterWidth, height)
				Else
					Dim sizeF As SizeF = DrawUtility.MeasureString(cachedGraphics, text, symbolFont)
					Dim width As Integer = CInt(Math.Ceiling(CDbl(sizeF.Width)))
					Dim height As Integer = CInt(Math.Ceiling(CDbl(sizeF.Height)))

					resultSize = New Size(width, height)
				End If

				DrawUtility.ReleaseCachedGraphics(cachedGraphics)
				If fontNormal IsNot Nothing Then
					fontNormal.Dispose()
				End If

				Return resultSize
			Else
				Dim reminderSymbol As Image = (If(Me._appointment.HasReminder AndAlso Me._appointment.Reminder.Enabled, scheduleControl.ReminderSymbol, Nothing))
				Dim recurrenceSymbol As Image = Nothing
				If Me._appointment.RecurringAppointmentRoot IsNot Nothing Then
					If Me._appointment.IsVariance Then
						recurrenceSymbol = scheduleControl.VarianceSymbol
					Else
						recurrenceSymbol = scheduleControl.RecurrenceSymbol
					End If
				End If

				Dim sw As Integer = (If(reminderSymbol IsNot Nothing, reminderSymbol.Width, 0))
				Dim sh As Integer = (If(reminderSymbol IsNot Nothing, reminderSymbol.Height, 0))
				Dim rw As Integer = (If(recurrenceSymbol IsNot Nothing, recurrenceSymbol.Width, 0))
				Dim rh As Integer = (If(recurrenceSymbol IsNot Nothing, recurrenceSymbol.Height, 0))

				' Mirrors PositionChildElements: the stacked size when both heights fit within
				' maxHeight, otherwise side by side. Images of 12x11 and 11x10 give 12x21 when
				' maxHeight is 21 or more, and 23x11 otherwise.
				If 0 < maxHeight AndAlso sh + rh <= maxHeight Then
					Return New Size(Math.Max(sw, rw), sh + rh)
				End If

				' the element is too small to display all symbols. show at least the reminder.
				Return New Size(sw + rw, Math.Max(sh, rh))
			End If
		End Function
#End Region 'GetSize

#Region "AdjustColors"
		Friend Shared Sub [AdjustColors](ByVal imageElement As ImageUIElement, ByVal foreColor As Color)
			If imageElement Is Nothing Then
				Return
			End If

			' Cleared first so the new maps replace any existing ones instead of adding to them.
			imageElement.ColorMaps = Nothing

			Dim maps As ColorMap() = New ColorMap(1) {}
			maps(0) = New ColorMap()

			maps(0).NewColor = Color.Transparent
			maps(0).OldColor = SymbolCharactersUIElement.TRANSPARENT_COLOR
			maps(1) = New ColorMap()

			maps(1).NewColor = foreColor
			maps(1).OldColor = SymbolCharactersUIElement.FOREGROUND_COLOR

			imageElement.ColorMaps = maps
		End Sub

		''' <summary>
		''' Drawn in the MS Outlook font set by InitAppearance, so what appears is that font's glyph
		''' for the character.
		''' </summary>
		Public Shared ReadOnly REMINDER_CHARACTER As Char = "A"c
		Public Shared ReadOnly RECURRENCE_CHARACTER As Char = "C"c
		Public Shared ReadOnly VARIANCE_CHARACTER As Char = "D"c
		Private Shared ReadOnly TRANSPARENT_COLOR As Color
		Private Shared ReadOnly FOREGROUND_COLOR As Color
#End Region 'AdjustColors

#End Region 'Added

#End Region 'Protected Properties/Methods/Events
	End Class
End Namespace
