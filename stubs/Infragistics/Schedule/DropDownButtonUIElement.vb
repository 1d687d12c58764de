' Stand-in for the control vendor's Infragistics.Win.DropDownButtonUIElement when the schedule family is built
' without the editors family (the suite's own DropDownButtonUIElement.vb, which holds the editors' drop down
' buttons too, comes in with Editors+Schedule, and this part is then compiled out). A button element that
' draws a down arrow; written from the schedule's owner header drop down button, which derives from it.
#If Not INFRAGISTICS_EDITORS Then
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
#End If
