' Stand-in for the control vendor's DropDownEditorButtonBase (Infragistics.Win.UltraWinEditors), not in the code
' base. An editor button that drops a control down under the editor: BeforeDropDown may cancel, AfterCloseUp
' follows the close. Written from the callers in Infragistics.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinEditors

    Public MustInherit Class DropDownEditorButtonBase
        Inherits EditorButton

        Private _dropDownForm As Form

        Public Event BeforeDropDown As BeforeEditorButtonDropDownEventHandler
        Public Event AfterCloseUp As EditorButtonEventHandler

        Protected Sub New()
        End Sub

        Protected Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        ''' <summary>The control shown when the button drops down.</summary>
        Protected MustOverride ReadOnly Property DropDownControl() As Control

        <Browsable(False)> _
        Public ReadOnly Property IsDroppedDown() As Boolean
            Get
                Return Me._dropDownForm IsNot Nothing AndAlso Me._dropDownForm.Visible
            End Get
        End Property

        Public Function DropDown() As Boolean
            If Me.IsDroppedDown OrElse Not Me.Enabled Then Return False
            Dim control As Control = Me.DropDownControl
            If control Is Nothing Then Return False
            Dim e As New BeforeEditorButtonDropDownEventArgs(Me, Nothing)
            RaiseEvent BeforeDropDown(Me, e)
            If e.Cancel Then Return False
            Dim element As UIElement = Me.UIElement
            Me._dropDownForm = New Form()
            Me._dropDownForm.FormBorderStyle = FormBorderStyle.None
            Me._dropDownForm.ShowInTaskbar = False
            Me._dropDownForm.StartPosition = FormStartPosition.Manual
            Me._dropDownForm.ClientSize = control.Size
            control.Location = Point.Empty
            Me._dropDownForm.Controls.Add(control)
            If element IsNot Nothing AndAlso element.Control IsNot Nothing Then
                Dim owner As Control = element.Control
                Me._dropDownForm.Location = owner.PointToScreen(New Point(element.Rect.Right - control.Width, owner.ClientSize.Height))
            End If
            AddHandler Me._dropDownForm.Deactivate, AddressOf Me.OnDropDownDeactivate
            Me._dropDownForm.Show()
            Return True
        End Function

        Private Sub OnDropDownDeactivate(ByVal sender As Object, ByVal e As EventArgs)
            Me.CloseUp()
        End Sub

        Public Sub CloseUp()
            If Me._dropDownForm Is Nothing Then Return
            Dim form As Form = Me._dropDownForm
            Me._dropDownForm = Nothing
            RemoveHandler form.Deactivate, AddressOf Me.OnDropDownDeactivate
            form.Controls.Clear()
            form.Close()
            form.Dispose()
            RaiseEvent AfterCloseUp(Me, New EditorButtonEventArgs(Me, Nothing))
        End Sub
    End Class

End Namespace
