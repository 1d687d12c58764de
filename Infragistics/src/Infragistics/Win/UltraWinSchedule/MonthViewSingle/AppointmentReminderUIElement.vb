' Draws an appointment's reminder indicator in the single-month view. It is a borderless, clipping
' element that holds one text child covering its whole rectangle. The appearance comes from the
' control's appointment appearance, and the font name is then fixed to a set face.
Imports Infragistics.Win.UltraWinSchedule

Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle
	Public Class AppointmentReminderUIElement
		Inherits UIElement

		Public Sub New(ByVal parent As UIElement, ByVal appointment As Appointment)
			MyBase.New(parent)
			Me.appointment = appointment
		End Sub


		''' <summary>
		''' The owning control must be an UltraMonthViewSingleBase, or the CType throws. After the
		''' control resolves the appointment appearance, the font name is overwritten and FontName
		''' is removed from the requested flags, so later resolution no longer asks for a font name.
		''' </summary>
		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Dim monthViewSingle As UltraMonthViewSingleBase = CType(Me.Control, UltraMonthViewSingleBase)
			monthViewSingle.ResolveAppointmentAppearance(Me.appointment, appearance, requestedProps)
			appearance.FontData.Name = "MS Outlook"
			requestedProps = requestedProps And (Not AppearancePropFlags.FontName)

		End Sub

		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				Return UIElementBorderStyle.None
			End Get
		End Property

		Protected Overrides ReadOnly Property ClipChildren() As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' Rebuilds the children on every pass. The old collection is discarded and a new text
		''' child is created that takes the whole Rect, and ClipChildren keeps its drawing inside
		''' this element.
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			If Not (Me.childElementsCollection Is Nothing) Then
				childElementsCollection = Nothing
			End If

			Dim textElement As New TextUIElement(Me, "A")
			textElement.Rect = Me.Rect
			MyBase.ChildElements.Add(textElement)
		End Sub 

		#Region "Member Variables"

		Private appointment As Appointment = Nothing

		#End Region

	End Class
End Namespace
