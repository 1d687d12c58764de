' Stand-in for the control vendor's EditorWithTextAndDropDownUIElementBase (Infragistics.Win), not in the code base.
' The element of a text editor with a drop-down: an EditorWithTextUIElement with the drop-down button at the
' editor's button alignment; a click on the button enters edit mode and drops the list down. Written from the callers in Infragistics.
Namespace Infragistics.Win

    Public Class EditorWithTextAndDropDownUIElementBase
        Inherits EditorWithTextUIElement

        Public Sub New(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal editor As EmbeddableEditorBase, ByVal ownerContext As Object)
            MyBase.New(parentElement, owner, editor, ownerContext)
        End Sub

        ''' <summary>The side the drop-down button sits on: the editor's button alignment.</summary>
        Public ReadOnly Property ButtonAlignment() As ButtonAlignment
            Get
                Dim dropDownEditor As EditorWithTextAndDropDownBase = TryCast(Me.Editor, EditorWithTextAndDropDownBase)
                If dropDownEditor Is Nothing Then Return Infragistics.Win.ButtonAlignment.Right
                Return dropDownEditor.ButtonAlignment
            End Get
        End Property

        Protected Overrides Function PositionDropDownButton(ByVal oldElements As UIElementsCollection, ByVal rect As Rectangle) As Rectangle
            If Me.Editor Is Nothing OrElse Not Me.Editor.SupportsDropDown OrElse Not Me.IncludeEditElements Then Return rect
            Dim displayStyle As ButtonDisplayStyle = ButtonDisplayStyle.Always
            Dim dropDownEditor As EditorWithTextAndDropDownBase = TryCast(Me.Editor, EditorWithTextAndDropDownBase)
            If dropDownEditor IsNot Nothing AndAlso Not dropDownEditor.IncludeDropDownButton Then Return rect
            Dim editor As EditorWithCombo = TryCast(Me.Editor, EditorWithCombo)
            If editor IsNot Nothing Then displayStyle = editor.ButtonDisplayStyle
            If displayStyle = ButtonDisplayStyle.Never Then Return rect
            If displayStyle <> ButtonDisplayStyle.Always AndAlso Not Me.IsInEditMode AndAlso Not Me.IsHotTracking Then Return rect
            Dim width As Integer = Math.Min(SystemInformation.VerticalScrollBarWidth, rect.Width)
            Dim button As ComboDropDownButtonUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(ComboDropDownButtonUIElement), True), ComboDropDownButtonUIElement)
            If button Is Nothing Then button = New ComboDropDownButtonUIElement(Me)
            If Me.ButtonAlignment = ButtonAlignment.Left Then
                button.Rect = New Rectangle(rect.X, rect.Y, width, rect.Height)
                rect = New Rectangle(rect.X + width, rect.Y, rect.Width - width, rect.Height)
            Else
                button.Rect = New Rectangle(rect.Right - width, rect.Y, width, rect.Height)
                rect = New Rectangle(rect.X, rect.Y, rect.Width - width, rect.Height)
            End If
            Me.ChildElements.Add(button)
            Return rect
        End Function

        ''' <summary>The drop-down button of the combo element.</summary>
        Public Class ComboDropDownButtonUIElement
            Inherits UIElement

            Public Sub New(ByVal parent As EmbeddableUIElementBase)
                MyBase.New(parent)
            End Sub

            Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
                Get
                    Return UIElementBorderStyle.Raised
                End Get
            End Property

            Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
                drawParams.DrawArrowIndicator(ScrollButton.Down, Me.RectInsideBorders, New Size(7, 4), Size.Empty, False, True, False)
            End Sub

            Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
                Dim element As EmbeddableUIElementBase = DirectCast(Me.Parent, EmbeddableUIElementBase)
                Dim editor As EmbeddableEditorBase = element.Editor
                If editor Is Nothing OrElse e.Button <> MouseButtons.Left Then Return False
                If editor.IsDroppedDown Then
                    editor.CloseUp()
                    Return True
                End If
                ' The owner hears of the press first (a grid makes the button's cell its active cell, or eats it).
                If Not element.IsInEditMode AndAlso element.RaiseMouseDownEvent(Me, e, True) Then Return True
                ' Entered from a mouse click, as by a click into the text: the text box takes the keyboard.
                If Not element.IsInEditMode Then editor.EnteringEditFromMouseClick = True
                If Not element.IsInEditMode AndAlso Not editor.EnterEditMode(element) Then Return True
                editor.DropDown()
                Return True
            End Function
        End Class
    End Class

End Namespace
