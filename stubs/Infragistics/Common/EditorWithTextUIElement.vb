' Stand-in for the control vendor's EditorWithTextUIElement (Infragistics.Win), which is not in the code base.
' The element of an EditorWithText: the editor's buttons (with the Editors family) at the sides and the text in
' the rest; in edit mode the editor's text box covers the text area. Written from the callers in Infragistics.
Namespace Infragistics.Win

    Public Class EditorWithTextUIElement
        Inherits EmbeddableUIElementBase
        Implements ISupportsActiveBorders

        Private _textRect As Rectangle

        ''' <summary>The display style the owner gives the element.</summary>
        Public ReadOnly Property DisplayStyle() As EmbeddableElementDisplayStyle Implements ISupportsActiveBorders.DisplayStyle
            Get
                Return Me.Owner.GetDisplayStyle(Me.OwnerContext)
            End Get
        End Property

        Private ReadOnly Property MouseIsOver() As Boolean Implements ISupportsActiveBorders.IsMouseOver
            Get
                Return Me.IsMouseOver
            End Get
        End Property

        ''' <summary>The owner's appearance of the editor's buttons.</summary>
        Public Sub ResolveButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements ISupportsActiveBorders.ResolveButtonAppearance
            Me.Owner.ResolveAppearance(Me.OwnerContext, appearance, requestedProps, EmbeddableEditorArea.Button, Me.IsMouseOver)
        End Sub

        Public Sub New(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal editor As EmbeddableEditorBase, ByVal ownerContext As Object)
            MyBase.New(parentElement, owner, editor, ownerContext)
        End Sub

        ''' <summary>The area the text (or, in edit mode, the text box) takes.</summary>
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
            Dim editor As EditorWithText = TryCast(Me.Editor, EditorWithText)
            If editor IsNot Nothing AndAlso editor.DisplaysTextBoxWhenInEditMode(Me) Then
                editor.PositionTextBox(Me)
                Return
            End If
            Dim text As String = String.Empty
            If editor IsNot Nothing Then text = editor.GetDisplayText(Me.Owner, Me.OwnerContext)
#If INFRAGISTICS_EDITORS Then
            Dim textElement As TextUIElement = TryCast(UIElement.ExtractExistingElement(old, GetType(EditorWithTextDisplayTextUIElement), True), TextUIElement)
            If textElement Is Nothing Then textElement = New EditorWithTextDisplayTextUIElement(Me, text)
#Else
            Dim textElement As TextUIElement = TryCast(UIElement.ExtractExistingElement(old, GetType(TextUIElement), True), TextUIElement)
            If textElement Is Nothing Then textElement = New TextUIElement(Me, text)
#End If
            textElement.Text = text
            textElement.MultiLine = Me.Owner IsNot Nothing AndAlso Me.Owner.IsMultiLine(Me.OwnerContext)
            textElement.WrapText = Me.Owner IsNot Nothing AndAlso Me.Owner.WrapText(Me.OwnerContext)
            textElement.Rect = rect
            Me.ChildElements.Add(textElement)
        End Sub

        ''' <summary>Drop-down editors put their drop-down button here and return the rest of rect.</summary>
        Protected Overridable Function PositionDropDownButton(ByVal oldElements As UIElementsCollection, ByVal rect As Rectangle) As Rectangle
            Return rect
        End Function
    End Class

End Namespace
