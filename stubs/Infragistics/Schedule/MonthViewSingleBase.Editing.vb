' Part of the stand-in UltraMonthViewSingleBase (MonthViewSingleBase.vb): the in-place editing of the activities the
' single month view and the week view show. The views reach it through UltraScheduleControlBase.EditorInfoProvider
' (which is this control when it implements IEmbeddableEditorOwner), and their edit elements through the
' UltraScheduleControlBaseEmbeddableEditorOwner. Written from those callers, after the day view's implementation
' (UltraDayView.SelectionAndEditorOwner.vb): an appointment edits its subject, a note its description.
Namespace Infragistics.Win.UltraWinSchedule

    Partial Public MustInherit Class UltraMonthViewSingleBase
        Implements IEmbeddableEditorOwner

        Private _activityEnteringEditMode As IEditableActivity
        Private _hookedEditor As EmbeddableEditorBase

        Private Function IEmbeddableEditorOwner_GetActivityText(ByVal activity As IEditableActivity) As String Implements IEmbeddableEditorOwner.GetActivityText
            Dim appointment As Appointment = TryCast(activity, Appointment)
            If appointment IsNot Nothing Then Return appointment.Subject
            Dim note As Note = TryCast(activity, Note)
            If note IsNot Nothing Then Return note.Description
            Return String.Empty
        End Function

        Private Function IEmbeddableEditorOwner_WrapActivityText(ByVal activity As IEditableActivity) As Boolean Implements IEmbeddableEditorOwner.WrapActivityText
            Return TypeOf activity Is Note
        End Function

        Private Function IEmbeddableEditorOwner_IsActivityMultiline(ByVal activity As IEditableActivity) As Boolean Implements IEmbeddableEditorOwner.IsActivityMultiline
            Return TypeOf activity Is Note
        End Function

        Private Function IEmbeddableEditorOwner_GetEditor(ByVal activity As IEditableActivity) As EmbeddableEditorBase Implements IEmbeddableEditorOwner.GetEditor
            Return Me.GetEditor(activity)
        End Function

        Private ReadOnly Property IEmbeddableEditorOwner_IsInEditMode() As Boolean Implements IEmbeddableEditorOwner.IsInEditMode
            Get
                Return Me.editModeActivity IsNot Nothing
            End Get
        End Property

        Private Function IEmbeddableEditorOwner_IsKeyMapped(ByVal keyData As Keys) As Boolean Implements IEmbeddableEditorOwner.IsKeyMapped
            Return Me.IsKeyMapped(keyData)
        End Function

        Private Function IEmbeddableEditorOwner_IsActivityInEditMode(ByVal activity As IEditableActivity) As Boolean Implements IEmbeddableEditorOwner.IsActivityInEditMode
            If activity Is Nothing Then Return False
            Return activity.IsInEditMode AndAlso activity.EditModeControl Is Me
        End Function

        Private Sub IEmbeddableEditorOwner_ResolveEditAppearance(ByVal activity As IEditableActivity, ByVal isInEditMode As Boolean, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements IEmbeddableEditorOwner.ResolveEditAppearance
            If TypeOf activity Is Appointment Then
                Me.ResolveAppointmentAppearance(CType(activity, Appointment), appearance, requestedProps)
            ElseIf TypeOf activity Is Note Then
                Me.ResolveNoteAppearance(CType(activity, Note), appearance, requestedProps)
            End If
            If isInEditMode AndAlso (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                appearance.BackColor = SystemColors.Window
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
        End Sub

        Private Function IEmbeddableEditorOwner_ExitEditMode(ByVal applyChanges As Boolean) As Boolean Implements IEmbeddableEditorOwner.ExitEditMode
            If Me.editModeActivity Is Nothing Then Return False
            Dim editor As EmbeddableEditorBase = Me.GetEditor(Me.editModeActivity)
            If editor Is Nothing OrElse Not editor.IsInEditMode Then
                Me.EndActivityEdit()
                Return True
            End If
            Return editor.ExitEditMode(True, applyChanges)
        End Function

        Private Sub IEmbeddableEditorOwner_EnterEditModeOnActivity(ByVal activity As IEditableActivity, ByVal embeddableElement As EmbeddableUIElementBase) Implements IEmbeddableEditorOwner.EnterEditModeOnActivity
            If activity Is Nothing OrElse activity.EditModeControl Is Me OrElse activity.IsReadOnly Then Return
            If activity.EditModeControl IsNot Nothing Then activity.EditModeControl.EditorInfoProvider.ExitEditMode(True)
            If Me.editModeActivity IsNot Nothing Then Me.EditorInfoProvider.ExitEditMode(True)
            Me.GetEditor(activity).EnterEditMode(embeddableElement)
        End Sub

        Private Function IEmbeddableEditorOwner_OnEditorBeforeEnterEditMode(ByVal editor As EmbeddableEditorBase, ByVal activity As IEditableActivity) As Boolean Implements IEmbeddableEditorOwner.OnEditorBeforeEnterEditMode
            If editor Is Nothing OrElse activity Is Nothing OrElse activity.IsReadOnly Then Return False
            Me._activityEnteringEditMode = activity
            Me.HookEditor(editor)
            Return True
        End Function

        Private Sub IEmbeddableEditorOwner_OnActivityDoubleClick(ByVal activity As IEditableActivity) Implements IEmbeddableEditorOwner.OnActivityDoubleClick
            Dim appointment As Appointment = TryCast(activity, Appointment)
            If appointment IsNot Nothing AndAlso Me.AutoAppointmentDialog AndAlso Me.CalendarInfo IsNot Nothing Then
                Me.CalendarInfo.DisplayAppointmentDialog(appointment)
            End If
        End Sub

        Private Sub HookEditor(ByVal editor As EmbeddableEditorBase)
            If editor Is Me._hookedEditor Then Return
            Me.UnhookEditor()
            Me._hookedEditor = editor
            AddHandler editor.BeforeEnterEditMode, AddressOf Me.Editor_BeforeEnterEditMode
            AddHandler editor.BeforeExitEditMode, AddressOf Me.Editor_BeforeExitEditMode
            AddHandler editor.AfterExitEditMode, AddressOf Me.Editor_AfterExitEditMode
        End Sub

        Private Sub UnhookEditor()
            If Me._hookedEditor Is Nothing Then Return
            RemoveHandler Me._hookedEditor.BeforeEnterEditMode, AddressOf Me.Editor_BeforeEnterEditMode
            RemoveHandler Me._hookedEditor.BeforeExitEditMode, AddressOf Me.Editor_BeforeExitEditMode
            RemoveHandler Me._hookedEditor.AfterExitEditMode, AddressOf Me.Editor_AfterExitEditMode
            Me._hookedEditor = Nothing
        End Sub

        Private Sub Editor_BeforeEnterEditMode(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
            Dim activity As IEditableActivity = Me._activityEnteringEditMode
            If activity Is Nothing OrElse e.Cancel Then Return
            Me._activityEnteringEditMode = Nothing
            activity.EditModeControl = Me
            Me.editModeActivity = activity
        End Sub

        ''' <summary>Writes the edited text back to the activity (the subject of an appointment, the description of a note).</summary>
        Private Sub Editor_BeforeExitEditMode(ByVal sender As Object, ByVal e As BeforeExitEditModeEventArgs)
            If e.Cancel OrElse Not e.ApplyChanges OrElse Me.editModeActivity Is Nothing Then Return
            Dim editor As EmbeddableEditorBase = TryCast(sender, EmbeddableEditorBase)
            If editor Is Nothing OrElse Not editor.IsValid OrElse editor.ElementBeingEdited Is Nothing Then Return
            Dim text As String = editor.DataValueToText(editor.Value, editor.ElementBeingEdited.Owner, editor.ElementBeingEdited.OwnerContext)
            If TypeOf Me.editModeActivity Is Appointment Then
                CType(Me.editModeActivity, Appointment).Subject = text
            ElseIf TypeOf Me.editModeActivity Is Note Then
                CType(Me.editModeActivity, Note).Description = text
            End If
        End Sub

        Private Sub Editor_AfterExitEditMode(ByVal sender As Object, ByVal e As EventArgs)
            Me.EndActivityEdit()
        End Sub

        Private Sub EndActivityEdit()
            If Me.editModeActivity IsNot Nothing Then
                Me.editModeActivity.EditModeControl = Nothing
                Me.editModeActivity = Nothing
            End If
            Me.DirtyControlChildElements(True)
        End Sub

    End Class

End Namespace
