' Stand-in for the control vendor's DateTimeEditor (Infragistics.Win), which is not in the code base.
' A masked editor for dates: the owner's mask (a date mask by default) edits the value, and its drop-down button
' shows a month calendar under the element; picking a day makes it the value. Written from the callers in Infragistics.
Imports System.ComponentModel

Namespace Infragistics.Win

    Public Class DateTimeEditor
        Inherits EditorWithMask

        Private _form As Form
        Private _calendar As MonthCalendar

        Public Event BeforeDropDown As CancelEventHandler
        Public Event AfterDropDown As EventHandler
        Public Event AfterCloseUp As EventHandler

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal defaultOwner As EmbeddableEditorOwnerBase)
            MyBase.New(defaultOwner)
        End Sub

        Public Overrides ReadOnly Property SupportsDropDown() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property IsDroppedDown() As Boolean
            Get
                Return Me._form IsNot Nothing AndAlso Me._form.Visible
            End Get
        End Property

        ''' <summary>Shows a month calendar at the value's date under the element being edited.</summary>
        Public Overrides Function DropDown() As Boolean
            If Not Me.IsInEditMode OrElse Me.IsDroppedDown Then Return False
            Dim cancel As New CancelEventArgs()
            RaiseEvent BeforeDropDown(Me, cancel)
            If cancel.Cancel Then Return False
            Dim element As EmbeddableUIElementBase = Me.ElementBeingEdited
            Dim owner As Control = element.Owner.GetControl(element.OwnerContext)
            Me._calendar = New MonthCalendar()
            Me._calendar.MaxSelectionCount = 1
            If Me.IsValid AndAlso TypeOf Me.Value Is DateTime Then Me._calendar.SetDate(DirectCast(Me.Value, DateTime))
            AddHandler Me._calendar.DateSelected, AddressOf Me.OnCalendarDateSelected
            Me._form = New Form()
            Me._form.FormBorderStyle = FormBorderStyle.None
            Me._form.ShowInTaskbar = False
            Me._form.StartPosition = FormStartPosition.Manual
            Me._form.ClientSize = Me._calendar.Size
            Me._form.Controls.Add(Me._calendar)
            If owner IsNot Nothing Then Me._form.Location = owner.PointToScreen(New Point(element.Rect.Left, element.Rect.Bottom))
            Me._form.Show()
            RaiseEvent AfterDropDown(Me, EventArgs.Empty)
            Return True
        End Function

        Private Sub OnCalendarDateSelected(ByVal sender As Object, ByVal e As DateRangeEventArgs)
            Me.Value = e.Start.Date
            Me.CloseUp()
        End Sub

        Public Overrides Sub CloseUp()
            If Me._form Is Nothing Then Return
            Dim form As Form = Me._form
            Me._form = Nothing
            form.Close()
            form.Dispose()
            Me._calendar = Nothing
            RaiseEvent AfterCloseUp(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnExitEditMode(ByVal applyChanges As Boolean)
            If Me.IsDroppedDown Then Me.CloseUp()
            MyBase.OnExitEditMode(applyChanges)
        End Sub

        Public Overrides Function GetEmbeddableElement(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByVal includeEditElements As Boolean, ByVal reserveSpaceForEditElements As Boolean, ByVal drawOuterBorders As Boolean, ByVal isToolTip As Boolean, ByVal previousElement As EmbeddableUIElementBase) As EmbeddableUIElementBase
            Dim element As DateTimeEditorUIElement = TryCast(previousElement, DateTimeEditorUIElement)
            If element Is Nothing OrElse element.Editor IsNot Me Then element = New DateTimeEditorUIElement(parentElement, owner, Me, ownerContext)
            element.Initialize(owner, Me, ownerContext, includeEditElements, reserveSpaceForEditElements, drawOuterBorders, isToolTip)
            Return element
        End Function

        Public Overrides Function GetEmbeddableElementType() As Type
            Return GetType(DateTimeEditorUIElement)
        End Function
    End Class

End Namespace
