' Part of UltraWinSchedule's CalendarComboEditor (CalendarCombo/CalendarComboEditor.vb) that the file lacks: the
' members of the edit text box's listener interface it does not implement there. The calendar combo takes no
' action on the text box's mouse events.
Namespace Infragistics.Win.UltraWinSchedule.CalendarCombo

    Partial Public Class CalendarComboEditor

        Private _textBoxDisableOwnerOnLeaveNotification As Boolean

        ''' <summary>Set while the calendar is dropped down, so that the text box losing focus to it does not end editing.</summary>
        Friend Property TextBoxDisableOwnerOnLeaveNotification() As Boolean
            Get
                Return Me._textBoxDisableOwnerOnLeaveNotification
            End Get
            Set(ByVal value As Boolean)
                Me._textBoxDisableOwnerOnLeaveNotification = value
            End Set
        End Property

        Private Sub IEmbeddableTextBoxListener_OnClick() Implements IEmbeddableTextBoxListener.OnClick
        End Sub

        Private Sub IEmbeddableTextBoxListener_OnDoubleClick() Implements IEmbeddableTextBoxListener.OnDoubleClick
        End Sub

        Private Sub IEmbeddableTextBoxListener_OnMouseDown(ByVal e As MouseEventArgs) Implements IEmbeddableTextBoxListener.OnMouseDown
        End Sub

        Private Sub IEmbeddableTextBoxListener_OnMouseHover() Implements IEmbeddableTextBoxListener.OnMouseHover
        End Sub

        Private Sub IEmbeddableTextBoxListener_OnMouseMove(ByVal e As MouseEventArgs) Implements IEmbeddableTextBoxListener.OnMouseMove
        End Sub

        Private Sub IEmbeddableTextBoxListener_OnMouseUp(ByVal e As MouseEventArgs) Implements IEmbeddableTextBoxListener.OnMouseUp
        End Sub

    End Class

End Namespace
