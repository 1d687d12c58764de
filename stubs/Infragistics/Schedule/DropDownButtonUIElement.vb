' Stand-in for the control vendor's Infragistics.Win.DropDownButtonUIElement (the suite's own
' DropDownButtonUIElement.vb needs more of the editor core than is stood in for, and stays out). A button
' element that draws a down arrow; written from the schedule's owner header drop down button, which derives from it.
Namespace Infragistics.Win

    Public Class DropDownButtonUIElement
        Inherits ButtonUIElementBase

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            drawParams.DrawArrowIndicator(ScrollButton.Down, Me.Rect, Me.Rect.Size, Me.ButtonState, Me.ButtonStyle, Me.ButtonType, True, False)
        End Sub

    End Class

End Namespace
