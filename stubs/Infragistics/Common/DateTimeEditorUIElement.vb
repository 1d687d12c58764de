' Stand-in for the control vendor's DateTimeEditorUIElement (Infragistics.Win), which is not in the code base.
' The element of a DateTimeEditor: the masked text with a drop-down button at the right. Written from the callers
' in Infragistics.
Namespace Infragistics.Win

    Public Class DateTimeEditorUIElement
        Inherits EditorWithMaskEmbeddableUIElement

        Public Sub New(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal editor As EmbeddableEditorBase, ByVal ownerContext As Object)
            MyBase.New(parentElement, owner, editor, ownerContext)
        End Sub

        Protected Overrides Function PositionDropDownButton(ByVal oldElements As UIElementsCollection, ByVal rect As Rectangle) As Rectangle
            If Not Me.IncludeEditElements Then Return rect
            Dim width As Integer = Math.Min(SystemInformation.VerticalScrollBarWidth, rect.Width)
            Dim button As EditorWithTextAndDropDownUIElementBase.ComboDropDownButtonUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(EditorWithTextAndDropDownUIElementBase.ComboDropDownButtonUIElement), True), EditorWithTextAndDropDownUIElementBase.ComboDropDownButtonUIElement)
            If button Is Nothing Then button = New EditorWithTextAndDropDownUIElementBase.ComboDropDownButtonUIElement(Me)
            button.Rect = New Rectangle(rect.Right - width, rect.Y, width, rect.Height)
            Me.ChildElements.Add(button)
            Return New Rectangle(rect.X, rect.Y, rect.Width - width, rect.Height)
        End Function
    End Class

End Namespace
