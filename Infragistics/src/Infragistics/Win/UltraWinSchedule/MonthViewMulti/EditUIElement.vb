' Supplies a text element for the calendar combo's edit area, built on the owning control's
' IUIElementTextProvider. When it sits under a CalendarComboEditorUIElement, its appearance comes
' from that editor's owner; otherwise the base appearance is used.
#Region "Imports"
Imports Infragistics.Win.UltraWinSchedule.CalendarCombo
Imports Infragistics.Win.UltraWinSchedule.CalendarCombo.NewCalendar
#End Region 'Imports

Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti

    Public Class EditUIElement
        Inherits DependentTextUIElement

        Private combo As UltraCalendarCombo = Nothing

        Public Sub New(ByVal parent As UIElement)
            ' CType throws if the parent's control does not implement IUIElementTextProvider.
            MyBase.New(parent, CType(parent.ControlElement.UltraControl, IUIElementTextProvider))

            Me.combo = TryCast(Me.Control(), UltraCalendarCombo)
        End Sub

        Protected Overrides Sub PositionChildElements()
        End Sub

        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)

            Dim editorArea As Infragistics.Win.UltraWinSchedule.CalendarCombo.CalendarComboEditorUIElement = TryCast(Me.GetAncestor(GetType(Infragistics.Win.UltraWinSchedule.CalendarCombo.CalendarComboEditorUIElement)), Infragistics.Win.UltraWinSchedule.CalendarCombo.CalendarComboEditorUIElement)

            If editorArea Is Nothing Then

                MyBase.InitAppearance(appearance, requestedProps)
            Else
                ' Asks the editor's owner for the Text area's appearance, passing the hot-tracking
                ' state. A False result means nothing was resolved, so the base defaults are
                ' applied instead.
                Dim resolved As Boolean = editorArea.Owner.ResolveAppearance(editorArea.OwnerContext, appearance, requestedProps, Infragistics.Win.EmbeddableEditorArea.Text, editorArea.IsHotTracking)

                If Not resolved Then
                    MyBase.InitAppearance(appearance, requestedProps)
                End If
            End If
        End Sub

    End Class

End Namespace
