#Region "Using directives"

Imports System
Imports System.Drawing

#End Region ' Using directives

Namespace Infragistics.Win.UltraWinEditors.UltraWinCalc
	''' <summary>
	''' The Calculator control client area UIElement.
	''' </summary>
	Public Class UltraCalculatorUIElement
		Inherits ControlUIElementBase

#Region "Constants and Members"

		Private ReadOnly defaultTextHeight As Integer = 24

		' The default size of the Calculator:
		' Default Size = { Width: 248, Height: 195 };

		' The default Calculator layout:
		' - Calc buttons are 36 wide x 28 high
		' - Edit buttons are 63 wide x 29 high
		' - Spacing between 2 buttons is 4
		' - Vertical space between text element and first row of edit buttons is 12
		Private ReadOnly defaultCalcButtonHeight As Integer = 28
		Private ReadOnly defaultCalcButtonWidth As Integer = 36
		Private ReadOnly defaultEditButtonHeight As Integer = 29
		Private ReadOnly defaultEditButtonWidth As Integer = 63
		Private ReadOnly defaultEditButtonTopSpace As Integer = 12
		Private ReadOnly defaultButtonSpacing As Integer = 4

		Private m_textElement As CalculatorTextUIElement = Nothing

#End Region ' Constants and Members

#Region "Constructor"

		''' <summary>
		''' Constructor for UltraCalculatorUIElement.
		''' </summary>
		Public Sub New(ByVal ultraCalculator As UltraCalculator)
			MyBase.New(ultraCalculator, ultraCalculator)
		End Sub

#End Region ' Constructor

#Region "InitAppearance"

		''' <summary>
		''' Sets up control's default appearance
		''' </summary>
		''' <param name="appearance">Appearance data to be initialized</param>
		''' <param name="requestedProps">Flags indicating which properties need to be resolved</param>
		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			' The calculator's appearance is resolved before the base element's defaults.
			Me.UltraCalculator.ResolveAppearance(appearance, requestedProps)

			MyBase.InitAppearance(appearance, requestedProps)
		End Sub

#End Region 'InitAppearance

#Region "PositionChildElements"

		''' <summary>
		''' Positions this element's children        
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			' Use the control style to position the child elements.
			If Me.UltraCalculator.CalculatorStyle = CalculatorStyle.Basic Then
				' Only the Basic style positions children here.
				Me.PositionBasicLayout()
			End If
		End Sub

#End Region ' PositionChildElements

#Region "PositionBasicLayout"

		''' <summary>
		''' Old children are kept aside so button and text elements can be taken from them instead
		''' of created anew.
		''' </summary>
		Private Sub PositionBasicLayout()
			' Store current child element collection
			Dim oldChildElements As UIElementsCollection = Me.childElementsCollection

			If Me.childElementsCollection IsNot Nothing Then
				Me.childElementsCollection = Nothing
			End If

			' Scale is the space available divided by the design size for the visible clusters.
			' For example, if RectInsideBorders is 372 wide and the design width is 248, scaleX is
			' 1.5, a calc button is 54 wide and the spacing is Fix(6) = 6.
			Dim scaleX As Single = (1.0F / Me.OriginalControlSize.Width) * Me.RectInsideBorders.Width
			Dim scaleY As Single = (1.0F / Me.OriginalControlSize.Height) * Me.RectInsideBorders.Height

			' The minus 2 is for the border that we'll apply
			'
			Dim textSize As New SizeF(Me.RectInsideBorders.Right - 2, defaultTextHeight * scaleY)
			Dim editButtonSize As New SizeF(defaultEditButtonWidth * scaleX, defaultEditButtonHeight * scaleY)
			Dim calcButtonSize As New SizeF(defaultCalcButtonWidth * scaleX, defaultCalcButtonHeight * scaleY)
			Dim calcButtonHorzSpacing As Integer = CInt(Fix(defaultButtonSpacing * scaleX))
			Dim calcButtonVertSpacing As Integer = CInt(Fix(defaultButtonSpacing * scaleY))
			Dim editButtonTopSpacing As Integer = CInt(Fix(defaultEditButtonTopSpace * scaleY))

			' The gap between the edit-button row and the button grid is twice the button spacing.
			Dim textToButtonsTopSpace As Integer = CInt(Fix(defaultButtonSpacing * 2 * scaleY))

			' Text
			Me.TextElement.Rect = New Rectangle(Me.RectInsideBorders.Location, textSize.ToSize())
			Me.ChildElements.Add(Me.TextElement)

			' Edit buttons
			Dim editButtonRect As New Rectangle(
				New Point(
				(Me.TextElement.Rect.Location.X + Me.TextElement.Rect.Size.Width) - editButtonSize.ToSize().Width,
				Me.TextElement.Rect.Location.Y + Me.TextElement.Rect.Size.Height + editButtonTopSpacing),
				editButtonSize.ToSize())

			' Save this position because we may want to display the memory text
			' below this element.
			'
			Dim memoryTextPosition As Rectangle = editButtonRect

			Dim calculatorButton As CalculatorButtonUIElement
			' Buttons 34, 33 and 32 are placed right to left from the text element's right edge,
			' each shifted by its width plus spacing. The indexes used in this method require
			' Buttons to hold at least 35 entries.
			calculatorButton = Me.GetCalculatorButtonUIElement(oldChildElements, Me.UltraCalculator.Buttons(34))
			calculatorButton.Rect = editButtonRect
			Me.ChildElements.Add(calculatorButton)

			editButtonRect.Offset(-(editButtonRect.Width + calcButtonHorzSpacing), 0)
			calculatorButton = Me.GetCalculatorButtonUIElement(oldChildElements, Me.UltraCalculator.Buttons(33))
			calculatorButton.Rect = editButtonRect
			Me.ChildElements.Add(calculatorButton)

			editButtonRect.Offset(-(editButtonRect.Width + calcButtonHorzSpacing), 0)
			calculatorButton = Me.GetCalculatorButtonUIElement(oldChildElements, Me.UltraCalculator.Buttons(32))
			calculatorButton.Rect = editButtonRect
			Me.ChildElements.Add(calculatorButton)

			' Memory buttons
			Dim MButtonsRect As New Rectangle(
				Me.TextElement.Rect.Location.X,
				memoryTextPosition.Bottom + textToButtonsTopSpace,
				calcButtonSize.ToSize().Width,
				4 * calcButtonSize.ToSize().Height + calcButtonVertSpacing * 3)

			Dim ClearButtonsRect As New Rectangle(
				Me.TextElement.Rect.Location.X,
				memoryTextPosition.Bottom + textToButtonsTopSpace,
				2 * calcButtonSize.ToSize().Width + calcButtonHorzSpacing,
				4 * calcButtonSize.ToSize().Height + calcButtonVertSpacing * 3)

			' Calc buttons
			Dim calculatorRect As New Rectangle(
				Me.TextElement.Rect.Location.X,
				memoryTextPosition.Bottom + textToButtonsTopSpace,
				5 * calcButtonSize.ToSize().Width + calcButtonHorzSpacing * 4,
				4 * calcButtonSize.ToSize().Height + calcButtonVertSpacing * 3)

			Dim buttonClusterWidth As Integer = calculatorRect.Width

			Dim extraSpace As Integer = 0

			' The gap between clusters is three times the button spacing.
			Dim originalClusterSpace As Integer = 3 * calcButtonHorzSpacing

			' Clusters run left to right: custom buttons, memory buttons, then the main grid.
			If Me.UltraCalculator.ShowCustomButtons AndAlso
				Me.UltraCalculator.ShowMemoryButtons Then
				buttonClusterWidth += ClearButtonsRect.Width + MButtonsRect.Width + 2 * originalClusterSpace

				' Leftover width is split in three parts, but only two are added here. The main
				' grid takes the rest through the width adjustment below. Integer division drops
				' any remainder.
				extraSpace = (Me.TextElement.Rect.Width - buttonClusterWidth) \ 3

				ClearButtonsRect.Width += extraSpace
				MButtonsRect.Width += extraSpace

				MButtonsRect.X = ClearButtonsRect.Right + originalClusterSpace
				calculatorRect.X = MButtonsRect.Right + originalClusterSpace

				Me.PositionCalcButtonSet(24, 32, 4, ClearButtonsRect, oldChildElements)
				Me.PositionCalcButtonSet(0, 4, 4, MButtonsRect, oldChildElements)

				Dim memoryTextUI As TextUIElement = Me.GetTextUIElement(oldChildElements, Me.UltraCalculator.GetMemoryText())
				' The memory text sits above the memory column in the edit-button row, one edit
				' button high, and is inset 4 horizontally and 2 vertically.
				Dim memoryTextRect As New Rectangle(MButtonsRect.X, MButtonsRect.Y - (CInt(Fix(editButtonSize.Height)) + textToButtonsTopSpace), MButtonsRect.Width, CInt(Fix(editButtonSize.Height)))
				memoryTextRect.Inflate(-4, -2)
				memoryTextUI.Rect = memoryTextRect
				Me.ChildElements.Add(memoryTextUI)
			ElseIf Me.UltraCalculator.ShowCustomButtons Then
				buttonClusterWidth += ClearButtonsRect.Width + originalClusterSpace
				extraSpace = (Me.TextElement.Rect.Width - buttonClusterWidth) \ 2
				ClearButtonsRect.Width += extraSpace
				calculatorRect.X = ClearButtonsRect.Right + originalClusterSpace

				Me.PositionCalcButtonSet(24, 32, 4, ClearButtonsRect, oldChildElements)
			ElseIf Me.UltraCalculator.ShowMemoryButtons Then
				buttonClusterWidth += MButtonsRect.Width + originalClusterSpace
				extraSpace = (Me.TextElement.Rect.Width - buttonClusterWidth) \ 2
				MButtonsRect.Width += extraSpace
				calculatorRect.X = MButtonsRect.Right + originalClusterSpace

				Me.PositionCalcButtonSet(0, 4, 4, MButtonsRect, oldChildElements)

				Dim memoryTextUI As TextUIElement = Me.GetTextUIElement(oldChildElements, Me.UltraCalculator.GetMemoryText())
				Dim memoryTextRect As New Rectangle(MButtonsRect.X, MButtonsRect.Y - (CInt(Fix(editButtonSize.Height)) + textToButtonsTopSpace), MButtonsRect.Width, CInt(Fix(editButtonSize.Height)))
				memoryTextRect.Inflate(-4, -2)
				memoryTextUI.Rect = memoryTextRect
				Me.ChildElements.Add(memoryTextUI)
			Else
				' With neither extra cluster, the main grid spans the full text width.
				calculatorRect.X = Me.TextElement.Rect.Location.X
				calculatorRect.Width = Me.TextElement.Rect.Size.Width
			End If

			' Reduce the width that we apply to the location so that it
			' does not go past the right edge of the text element.
			'
			calculatorRect.Width = calculatorRect.Width + (Me.TextElement.Rect.Location.X + Me.TextElement.Rect.Size.Width - calculatorRect.Right)
			' Buttons 4 to 23 form the main grid of 5 columns by 4 rows.
			Me.PositionCalcButtonSet(4, 24, 4, calculatorRect, oldChildElements)
		End Sub

#End Region ' PositionBasicLayout

#Region "PositionCalcButtonSet"

		Private Sub PositionCalcButtonSet(ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal rowCount As Integer, ByVal rectBound As Rectangle, ByVal oldElements As UIElementsCollection)
			' Calculate the scale factor based on the rectinsideborders.
			' Also, we'll want to stretch the cells in the last row to the
			' bottom.
			'
			Dim scaleX As Single = (1.0F / Me.OriginalControlSize.Width) * Me.RectInsideBorders.Width
			Dim scaleY As Single = (1.0F / Me.OriginalControlSize.Height) * Me.RectInsideBorders.Height

			Dim calcButtonSize As New SizeF(defaultCalcButtonWidth * scaleX, defaultCalcButtonHeight * scaleY)
			Dim calcButtonHorzSpacing As Integer = CInt(Fix(defaultButtonSpacing * scaleX))
			Dim calcButtonVertSpacing As Integer = CInt(Fix(defaultButtonSpacing * scaleY))

			' This is the ceiling of the button count over the row count: 20 buttons in 4 rows
			' give 5 columns, and 8 give 2. Every call here passes a count that is a multiple of
			' 4.
			Dim colCount As Integer = (endIndex - startIndex) \ rowCount
			If (endIndex - startIndex) Mod rowCount <> 0 Then
				colCount += 1
			End If

			' Make the width of the last button in a row stretch to the end of the rowbound
			Dim calcButtonRect As New Rectangle(rectBound.Location, calcButtonSize.ToSize())
			' Width not covered by natural-size buttons and gaps is shared out. For example, a
			' bound of 221 with 36-wide buttons, spacing 4 and 5 columns gives 221 - 196 = 25, so
			' each column but the last widens by 5. The last column stretches to rectBound.Right
			' and takes the remainder.
			Dim extraSpace As Integer = rectBound.Width - (calcButtonRect.Width * colCount + calcButtonHorzSpacing * (colCount - 1))
			Dim incrementalSpace As Integer = extraSpace \ colCount

			Dim buttonIndex As Integer = startIndex
			Dim i, j As Integer

			For i = 0 To colCount - 1
				calcButtonRect.Y = rectBound.Location.Y

				For j = 0 To rowCount - 1
					Dim calculatorButton As CalculatorButtonUIElement = Me.GetCalculatorButtonUIElement(oldElements, Me.UltraCalculator.Buttons(buttonIndex))

					calculatorButton.Rect = calcButtonRect

					' We'll want to adjust the width for the last column. We should not have
					' to adjust it for the horizontal spacing.
					'
					If i = colCount - 1 Then
						Dim r As Rectangle = calculatorButton.Rect
						r.Width += (rectBound.Right - r.Right)
						calculatorButton.Rect = r
					Else
						Dim r As Rectangle = calculatorButton.Rect
						r.Width += incrementalSpace
						calculatorButton.Rect = r
					End If

					' We'll want to adjust the height for the last row in the column to
					' stretch to the bottom. We should not have to adjust it for the 
					' vertical spacing.
					'
					If j = rowCount - 1 Then
						Dim r As Rectangle = calculatorButton.Rect
						' The last row reaches one pixel above RectInsideBorders.Bottom, which
						' absorbs the vertical space lost when spacing is truncated with Fix.
						r.Height += (Me.RectInsideBorders.Bottom - calcButtonRect.Bottom - 1)
						calculatorButton.Rect = r
					End If
					Me.ChildElements.Add(calculatorButton)

					calcButtonRect.Y += (calcButtonRect.Height + calcButtonVertSpacing)
					buttonIndex += 1
				Next

				' The next column starts after the widened button, so columns advance by the
				' button width plus the incremental space plus spacing.
				calcButtonRect.X = calcButtonRect.Right + incrementalSpace + calcButtonHorzSpacing
			Next
		End Sub

#End Region ' PositionCalcButtonSet

#Region "GetCalculatorButtonUIElement"

		Private Function GetCalculatorButtonUIElement(ByVal oldElements As UIElementsCollection, ByVal buttonContext As CalculatorButton) As CalculatorButtonUIElement
			' A reused element is rebound to the given button with Initialize, so it shows the new
			' button's state.
			Dim element As CalculatorButtonUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(CalculatorButtonUIElement), True), CalculatorButtonUIElement)
			If element Is Nothing Then
				element = New CalculatorButtonUIElement(Me, buttonContext)
			Else
				element.Initialize(buttonContext)
			End If
			Return element
		End Function

#End Region 'GetCalculatorButtonUIElement

#Region "GetTextUIElement"

		Private Function GetTextUIElement(ByVal oldElements As UIElementsCollection, ByVal text As String) As TextUIElement
			Dim element As TextUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(TextUIElement), True), TextUIElement)
			If element Is Nothing Then
				element = New TextUIElement(Me, text)
			Else
				element.Text = text
			End If

			' The style is set on every call so reused and new elements look the same.
			element.BorderStyleOverride = UIElementBorderStyle.Inset
			element.TextHAlign = HAlign.Center
			element.TextVAlign = VAlign.Middle

			Return element
		End Function

#End Region 'GetTextUIElement

#Region "Properties"

		Private ReadOnly Property UltraCalculator As UltraCalculator
			Get
				' This returns Nothing if the control is not an UltraCalculator. Callers
				' dereference it without a check.
				Return TryCast(Me.Control, UltraCalculator)
			End Get
		End Property

		Friend ReadOnly Property TextElement As CalculatorTextUIElement
			Get
				' The text element is created once and kept for this element's lifetime, not taken
				' from old children. It starts as "0" followed by the decimal symbol.
				If Me.m_textElement Is Nothing Then
					Me.m_textElement = New CalculatorTextUIElement(Me, "0" & Me.UltraCalculator.DecimalSymbol)
					Me.m_textElement.TextHAlign = HAlign.Right
				End If

				Return Me.m_textElement
			End Get
		End Property

		''' <summary>
		''' 248 is the design width with memory buttons and no custom buttons. Without memory it is
		''' 248 - 44 = 204. Custom buttons add 84, giving 332 with memory or 288 without.
		''' </summary>
		Private ReadOnly Property OriginalControlSize As Size
			Get
				Dim defaultButtonWidth As Integer = Me.defaultCalcButtonWidth + Me.defaultButtonSpacing
				Dim defaultControlWidth As Integer = 248
				Dim defaultControlHeight As Integer = 195

				If Not Me.UltraCalculator.ShowMemoryButtons Then
					defaultControlWidth -= defaultButtonWidth + Me.defaultButtonSpacing
				End If

				If Me.UltraCalculator.ShowCustomButtons Then
					defaultControlWidth += 2 * defaultButtonWidth + Me.defaultButtonSpacing
				End If

				Return New Size(defaultControlWidth, defaultControlHeight)
			End Get
		End Property

#End Region ' Properties

#Region "BorderStyle"

		''' <summary>
		''' Returns the border style
		''' </summary>
		Public Overrides ReadOnly Property BorderStyle As UIElementBorderStyle
			Get
				Return Me.UltraCalculator.BorderStyle
			End Get
		End Property

#End Region 'BorderStyle
	End Class
End Namespace
