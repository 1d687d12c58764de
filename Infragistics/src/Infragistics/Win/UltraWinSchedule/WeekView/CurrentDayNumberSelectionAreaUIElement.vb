' Fills the highlighted box behind today's day number in the week view when today is selected. The
' element holds the number text and, on each layout pass, reuses or creates a single TextUIElement
' that spans the area inside its borders. Its colors always come from the selected day header
' appearance for today's date, so it is only meaningful when placed on the current day.
Imports System.Drawing.Drawing2D

Namespace Infragistics.Win.UltraWinSchedule.WeekView

#Region "CurrentDayNumberSelectionAreaUIElement"

    Public Class CurrentDayNumberSelectionAreaUIElement
        Inherits Infragistics.Win.UIElement

        ''' <summary>
        ''' Number shown by the child text element; Initialize replaces it when the element is
        ''' reused.
        ''' </summary>
        Private text As String = String.Empty


        Public Sub New(ByVal parent As UIElement, ByVal text As String)
            MyBase.New(parent)
            Initialize(text)
        End Sub 'New

        Friend Sub Initialize(ByVal text As String)
            Me.text = text
        End Sub 'Initialize


#Region "PositionChildElements - overriden to add a text element"

        Protected Overrides Sub PositionChildElements()
            Dim oldElements As Infragistics.Win.UIElementsCollection = MyBase.ChildElements
            ' Clearing the collection lets ChildElements start empty, while oldElements is kept so
            ' the text child can be pulled out and reused.
            Me.childElementsCollection = Nothing

            Dim textElement As TextUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(TextUIElement), True), TextUIElement)

            If textElement Is Nothing Then
                textElement = New TextUIElement(Me, Me.text)
            Else
                textElement.Text = Me.text
            End If

            textElement.Rect = RectInsideBorders

            Me.ChildElements.Add(textElement)

        End Sub

#End Region  'PositionChildElements - overriden to add a text element

#Region "InitAppearance - resolves the appearance of the element"
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            Dim ultraControl As UltraWeekView = TryCast(Me.Control, UltraWeekView)

            ' Resolves for DateTime.Today rather than for the parent day's date.
            ultraControl.ResolveSelectedDayHeaderAppearance(DateTime.Today, appearance, requestedProps)
        End Sub

#End Region 'InitAppearance - resolves the appearance of the element

    End Class 'CurrentDayNumberSelectionAreaUIElement

#End Region 'CurrentDayNumberSelectionAreaUIElement

End Namespace 'Infragistics.Win.UltraWinSchedule.WeekView
