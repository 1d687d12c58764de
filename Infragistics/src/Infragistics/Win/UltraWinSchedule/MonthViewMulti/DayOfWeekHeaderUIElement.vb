' Draws one day-of-week caption in the header row of a month. The text comes from the control's
' GetDayOfWeekCaption and is refreshed when the parent reuses the element through Reset; the
' DayOfWeek is also set as the primary context. Appearance, enabled state and font overrides are
' taken from the control at draw time. Selecting the header selects the enclosing month when month
' selection is allowed.
#Region "Imports"

Imports System.Drawing
Imports System.Windows.Forms

#End Region

Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti


	Public Class DayOfWeekHeaderUIElement
		Inherits TextUIElement

		''' <summary>
		''' Shared default appearance: transparent background, window-text border, and text centred
		''' both ways.
		''' </summary>
		Shared Sub New()
			DayOfWeekHeaderUIElement.defaultAppData = New AppearanceData()
			DayOfWeekHeaderUIElement.defaultAppData.BackColor = Color.Transparent
			DayOfWeekHeaderUIElement.defaultAppData.BorderColor = SystemColors.WindowText
			DayOfWeekHeaderUIElement.defaultAppData.TextHAlign = HAlign.Center
			DayOfWeekHeaderUIElement.defaultAppData.TextVAlign = VAlign.Middle
		End Sub

		Public Sub New(ByVal parent As UIElement, ByVal dayOfWeek As DayOfWeek)
			MyBase.New(parent, String.Empty)
			Me.currentDayOfWeek = dayOfWeek
			' Set as PrimaryContext so that context lookups from this element resolve to its day
			' of the week.
			Me.PrimaryContext = dayOfWeek

			Me.monthViewMulti = DirectCast(Me.ControlElement.UltraControl, UltraMonthViewMultiBase)

			Me.Text = Me.monthViewMulti.GetDayOfWeekCaption(Me.currentDayOfWeek)
		End Sub

		Friend Sub Reset(ByVal dayOfWeek As DayOfWeek)
			Me.currentDayOfWeek = dayOfWeek
			Me.PrimaryContext = dayOfWeek

			Me.Text = Me.monthViewMulti.GetDayOfWeekCaption(Me.currentDayOfWeek)
		End Sub

		Private currentDayOfWeek As DayOfWeek = Nothing
		Private monthViewMulti As UltraMonthViewMultiBase = Nothing

		Public ReadOnly Property DayOfWeek() As DayOfWeek
			Get
				Return Me.currentDayOfWeek
			End Get
		End Property

		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				Return UIElementBorderStyle.Solid
			End Get
		End Property

		''' <summary>
		''' Only the bottom edge gets a solid border, which underlines the caption row.
		''' </summary>
		Public Overrides ReadOnly Property BorderSides() As Border3DSide
			Get
				Return Border3DSide.Bottom
			End Get
		End Property


		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			' Enabled follows the day of the week each time appearance is resolved, so a disabled
			' day shows as disabled without the element being rebuilt.
			Me.Enabled = Me.currentDayOfWeek.Enabled

			Me.monthViewMulti.ResolveDayOfWeekHeaderAppearance(Me.currentDayOfWeek.DayOfTheWeek, appearance, requestedProps, False)

		End Sub

		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)

			drawParams.DrawBackColor(Me.RectInsideBorders)

		End Sub

		Public Overrides ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
			Get
				Dim selectedMonth As Month = Nothing

				' With month selection on, the header selects the Month of its MonthUIElement
				' ancestor; otherwise selection is handed to the parent, and Nothing is returned
				' when there is no parent.
				If Me.monthViewMulti.AllowMonthSelection Then
					Dim monthElement As MonthUIElement = DirectCast(Me.GetAncestor(GetType(MonthUIElement)), MonthUIElement)

					selectedMonth = monthElement.VisibleMonth.Month

					If Me.monthViewMulti.UseAlternateSelectedDateRanges Then
						Return selectedMonth.AlternateSelectableItem
					Else
						Return selectedMonth
					End If
				ElseIf Not Me.Parent Is Nothing Then
					Return Me.Parent.SelectableItem
				End If

				Return Nothing
			End Get
		End Property

		Protected Overrides Sub AdjustTextDisplayRect(ByRef displayRect As Rectangle)
			Dim appearance As New AppearanceData
			' Only the alignment flags are requested, so InitAppearance resolves just enough to
			' choose the shift direction.
			Dim props As AppearancePropFlags = AppearancePropFlags.TextHAlign Or AppearancePropFlags.TextVAlign
			Dim oVal As Size = monthViewMulti.MonthSizeInfo.TextUIElementAdjustment
			Me.InitAppearance(appearance, props)

			' The rect grows by the adjustment width; left-aligned text keeps its X, and any other
			' alignment moves left by the same amount. With an adjustment of (2,1) and centred
			' text, the width grows by 2, X drops by 2 and Y is unchanged.
			displayRect.Width += oVal.Width
			Select Case appearance.TextHAlign
				Case HAlign.Center
					displayRect.X -= oVal.Width
				Case HAlign.Left
					' don't need to do anything.
				Case Else
					displayRect.X -= oVal.Width
			End Select
			' Vertically, top-aligned text moves up by the adjustment height, middle-aligned text
			' stays put, and any other alignment moves down.
			Select Case appearance.TextVAlign
				Case VAlign.Top
					displayRect.Y -= oVal.Height
				Case VAlign.Middle
				Case Else
					displayRect.Y += oVal.Height
			End Select
		End Sub


		Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
			' The font override is applied to the draw appearance before the base class renders
			' the text.
			If monthViewMulti.OverrideFontSettings Then
				monthViewMulti.InitializeFontOverride(drawParams.AppearanceData)
			End If
			MyBase.DrawForeground(drawParams)
		End Sub

		Friend Shared defaultAppData As AppearanceData
	End Class
End Namespace
