' Part of UltraWinSchedule's CalendarComboEditor (CalendarCombo/CalendarComboEditor.vb) that the file lacks: the
' members of the edit text box's listener interface it does not implement there, and whether its calendar is
' dropped down. The calendar combo takes no action on the text box's mouse events.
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

        ''' <summary>True while the drop-down manager shows the calendar for the control being edited in.</summary>
        Public Overrides ReadOnly Property IsDroppedDown() As Boolean
            Get
                If Me.ElementBeingEdited Is Nothing Then Return False
                Return DropDownManager.IsDroppedDown(Me.ElementBeingEdited.Owner.GetControl(Me.ElementBeingEdited.OwnerContext)) AndAlso
                    Me.CalendarComboControl.InternalCalendarDropDownControl.Parent IsNot Nothing
            End Get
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
