' Stand-in for the control vendor's EditorWithMaskEmbeddableUIElement (Infragistics.Win), not in the code base.
' The element of an EditorWithMask: buttons (with the Editors family) at the sides, the masked text in the rest;
' in edit mode the editor's text box covers the text area. Written from the callers in Infragistics.
Namespace Infragistics.Win

    Public Class EditorWithMaskEmbeddableUIElement
        Inherits EmbeddableUIElementBase

        Private _textRect As Rectangle

        Public Sub New(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal editor As EmbeddableEditorBase, ByVal ownerContext As Object)
            MyBase.New(parentElement, owner, editor, ownerContext)
        End Sub

        Public ReadOnly Property TextRect() As Rectangle
            Get
                Return Me._textRect
            End Get
        End Property

        Protected Overrides Sub PositionChildElements()
            Dim old As UIElementsCollection = Me.childElementsCollection
            Me.childElementsCollection = Nothing
            Dim rect As Rectangle = Me.RectInsideBorders
#If INFRAGISTICS_EDITORS Then
            Dim buttons As Infragistics.Win.UltraWinEditors.EmbeddableEditorButtonBase = TryCast(Me.Editor, Infragistics.Win.UltraWinEditors.EmbeddableEditorButtonBase)
            If buttons IsNot Nothing AndAlso Me.IncludeEditElements Then
                If buttons.HasButtonsLeft Then
                    For Each button As Infragistics.Win.UltraWinEditors.EditorButtonBase In buttons.ButtonsLeft
                        If Not button.Visible Then Continue For
                        Dim width As Integer = Math.Min(button.GetButtonWidth(rect.Height), rect.Width)
                        Dim element As UIElement = button.CreateUIElement(UIElement.ExtractExistingElement(old, button.UIElementType, True), Me)
                        If element Is Nothing Then Continue For
                        element.Rect = New Rectangle(rect.X, rect.Y, width, rect.Height)
                        Me.ChildElements.Add(element)
                        rect = New Rectangle(rect.X + width, rect.Y, rect.Width - width, rect.Height)
                    Next
                End If
                If buttons.HasButtonsRight Then
                    For Each button As Infragistics.Win.UltraWinEditors.EditorButtonBase In buttons.ButtonsRight
                        If Not button.Visible Then Continue For
                        Dim width As Integer = Math.Min(button.GetButtonWidth(rect.Height), rect.Width)
                        Dim element As UIElement = button.CreateUIElement(UIElement.ExtractExistingElement(old, button.UIElementType, True), Me)
                        If element Is Nothing Then Continue For
                        element.Rect = New Rectangle(rect.Right - width, rect.Y, width, rect.Height)
                        Me.ChildElements.Add(element)
                        rect = New Rectangle(rect.X, rect.Y, rect.Width - width, rect.Height)
                    Next
                End If
            End If
#End If
            rect = Me.PositionDropDownButton(old, rect)
            Me._textRect = rect
            Dim editor As EditorWithMask = TryCast(Me.Editor, EditorWithMask)
            If editor Is Nothing Then Return
            If Me.IsInEditMode AndAlso editor.EditTextBox IsNot Nothing Then
                editor.PositionTextBox(Me)
                Return
            End If
            Dim text As String = editor.GetDisplayText(Me.Owner, Me.OwnerContext)
            Dim textElement As TextUIElement = TryCast(UIElement.ExtractExistingElement(old, GetType(TextUIElement), True), TextUIElement)
            If textElement Is Nothing Then textElement = New TextUIElement(Me, text)
            textElement.Text = text
            textElement.Rect = rect
            Me.ChildElements.Add(textElement)
        End Sub

        ''' <summary>Drop-down editors put their drop-down button here and return the rest of rect.</summary>
        Protected Overridable Function PositionDropDownButton(ByVal oldElements As UIElementsCollection, ByVal rect As Rectangle) As Rectangle
            Return rect
        End Function
    End Class

End Namespace
