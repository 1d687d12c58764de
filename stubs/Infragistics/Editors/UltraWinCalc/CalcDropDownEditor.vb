' Stand-in for the control vendor's CalcDropDownEditor (Infragistics.Win.UltraWinEditors.UltraWinCalc), not in the
' code base. The text editor of an UltraCalculatorDropDown: its drop-down button shows the control's calculator
' host under the element; closing it ends the drop-down. Written from the callers in Infragistics.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinEditors.UltraWinCalc

    Public Class CalcDropDownEditor
        Inherits EditorWithTextAndDropDownBase

        Private ReadOnly _control As UltraCalculatorDropDown
        Private _form As Form

        Public Sub New(ByVal control As UltraCalculatorDropDown)
            MyBase.New()
            Me._control = control
        End Sub

        Public Sub New(ByVal owner As EmbeddableEditorOwnerBase, ByVal control As UltraCalculatorDropDown)
            MyBase.New(owner)
            Me._control = control
        End Sub

        Public Overrides ReadOnly Property IsDroppedDown() As Boolean
            Get
                Return Me._form IsNot Nothing AndAlso Me._form.Visible
            End Get
        End Property

        Public Overrides Function DropDown() As Boolean
            If Not Me.IsInEditMode OrElse Me.IsDroppedDown Then Return False
            Dim cancel As New CancelEventArgs()
            Me.OnBeforeDropDown(cancel)
            If cancel.Cancel Then Return False
            Dim host As CalcDropDownHost = Me._control.CalcDropDownHost
            If host Is Nothing Then Return False
            Dim element As EmbeddableUIElementBase = Me.ElementBeingEdited
            Dim owner As Control = element.Owner.GetControl(element.OwnerContext)
            Me._form = New Form()
            Me._form.FormBorderStyle = FormBorderStyle.None
            Me._form.ShowInTaskbar = False
            Me._form.StartPosition = FormStartPosition.Manual
            Me._form.ClientSize = host.Size
            host.Location = Point.Empty
            Me._form.Controls.Add(host)
            Dim keyboard As Control = Nothing
            If owner IsNot Nothing Then
                Me._form.Location = owner.PointToScreen(New Point(element.Rect.Left, element.Rect.Bottom))
                keyboard = DropDownManager.KeyboardControl(owner)
            End If
            Me._form.Show()
            ' As the drop-down manager's popups: the keyboard stays with the control that had it, so Escape and leaving
            ' the control close the calculator.
            If keyboard IsNot Nothing Then keyboard.Focus()
            Me.OnAfterDropDown(EventArgs.Empty)
            Return True
        End Function

        Public Overrides Sub CloseUp()
            If Me._form Is Nothing Then Return
            Dim form As Form = Me._form
            Me._form = Nothing
            form.Controls.Clear()
            form.Close()
            form.Dispose()
            Me.OnAfterCloseUp(EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnExitEditMode(ByVal applyChanges As Boolean)
            If Me.IsDroppedDown Then Me.CloseUp()
            MyBase.OnExitEditMode(applyChanges)
        End Sub
    End Class

End Namespace
