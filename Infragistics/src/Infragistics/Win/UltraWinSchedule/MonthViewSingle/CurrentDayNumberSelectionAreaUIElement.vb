' Shows the day number for today's day when it is selected and drawn with its own selection area.
' DayNumberUIElement creates or reuses this element and passes its text through Initialize. On
' each layout the element holds one text child that fills its inside rect.
Imports System.Collections.Generic
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle

	Public Class CurrentDayNumberSelectionAreaUIElement
		Inherits UIElement

		Public Sub New(ByVal parent As UIElement, ByVal text As String)
			MyBase.New(parent)

			Me.Initialize(text)
		End Sub

		Friend Sub Initialize(ByVal text As String)
			Me.text = text
		End Sub

		Protected Overrides Sub PositionChildElements()
			' Keep the current list of elements to reuse.
			Dim oldElements As Infragistics.Win.UIElementsCollection = Me.ChildElements

			' Create new list.
			Me.childElementsCollection = Nothing

			' Reuses the text child from the previous layout when there is one, instead of
			' allocating a new element on every layout.
			Dim textElement As TextUIElement = TryCast(Infragistics.Win.UIElement.ExtractExistingElement(oldElements, GetType(TextUIElement), True), TextUIElement)

			If textElement Is Nothing Then
				textElement = New TextUIElement(Me, Me.text)
			Else
				textElement.Text = Me.text
			End If

			textElement.Rect = Me.RectInsideBorders

			Me.ChildElements.Add(textElement)
		End Sub

		Private text As String = String.Empty

		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Dim monthView As UltraMonthViewSingle = CType(Me.Control, UltraMonthViewSingle)
			' Resolves for Date.Today regardless of the parent's date; DayNumberUIElement adds
			' this element only when its day is today and selected.
			monthView.ResolveSelectedDayHeaderAppearance(Date.Today, appearance, requestedProps)
		End Sub
	End Class

End Namespace
