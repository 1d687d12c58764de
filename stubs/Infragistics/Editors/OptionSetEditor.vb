' Stand-in for the control vendor's OptionSetEditor (Infragistics.Win), which is not in the code base.
' The option set editor: its element shows the owner's value list as radio buttons, one an item, in rows from
' ItemOrigin; clicking one (or setting Value) checks that item, whose data value is the editor's value. Written
' from the callers in Infragistics.
Imports System.ComponentModel

Namespace Infragistics.Win

    Public Class OptionSetEditor
        Inherits EmbeddableEditorBase
        Implements IValueListOwner

        Private _focusedIndex As Integer = -1
        Private _horizontalItemSpacing As Integer
        Private _verticalItemSpacing As Integer
        Private _itemOrigin As Point = Point.Empty
        Private _maxColumnWidth As Integer
        Private _minColumnWidth As Integer
        Private _textIndentation As Integer

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal defaultOwner As EmbeddableEditorOwnerBase)
            MyBase.New(defaultOwner)
        End Sub

#Region "Layout settings"

        Public Property HorizontalItemSpacing() As Integer
            Get
                Return Me._horizontalItemSpacing
            End Get
            Set(ByVal value As Integer)
                Me._horizontalItemSpacing = value
            End Set
        End Property

        Public Function ShouldSerializeHorizontalItemSpacing() As Boolean
            Return Me._horizontalItemSpacing <> 0
        End Function

        Public Sub ResetHorizontalItemSpacing()
            Me._horizontalItemSpacing = 0
        End Sub

        Public Property VerticalItemSpacing() As Integer
            Get
                Return Me._verticalItemSpacing
            End Get
            Set(ByVal value As Integer)
                Me._verticalItemSpacing = value
            End Set
        End Property

        Public Function ShouldSerializeVerticalItemSpacing() As Boolean
            Return Me._verticalItemSpacing <> 0
        End Function

        Public Sub ResetVerticalItemSpacing()
            Me._verticalItemSpacing = 0
        End Sub

        Public Property ItemOrigin() As Point
            Get
                Return Me._itemOrigin
            End Get
            Set(ByVal value As Point)
                Me._itemOrigin = value
            End Set
        End Property

        Public Function ShouldSerializeItemOrigin() As Boolean
            Return Not Me._itemOrigin.IsEmpty
        End Function

        Public Sub ResetItemOrigin()
            Me._itemOrigin = Point.Empty
        End Sub

        Public Property MaxColumnWidth() As Integer
            Get
                Return Me._maxColumnWidth
            End Get
            Set(ByVal value As Integer)
                Me._maxColumnWidth = value
            End Set
        End Property

        Public Property MinColumnWidth() As Integer
            Get
                Return Me._minColumnWidth
            End Get
            Set(ByVal value As Integer)
                Me._minColumnWidth = value
            End Set
        End Property

        Public Property TextIndentation() As Integer
            Get
                Return Me._textIndentation
            End Get
            Set(ByVal value As Integer)
                Me._textIndentation = value
            End Set
        End Property

        Public Function ShouldSerializeTextIndentation() As Boolean
            Return Me._textIndentation <> 0
        End Function

        Public Sub ResetTextIndentation()
            Me._textIndentation = 0
        End Sub

        Protected Overrides Sub InitializeFrom(ByVal source As EmbeddableEditorBase)
            Dim other As OptionSetEditor = TryCast(source, OptionSetEditor)
            If other IsNot Nothing Then
                Me._horizontalItemSpacing = other._horizontalItemSpacing
                Me._verticalItemSpacing = other._verticalItemSpacing
                Me._itemOrigin = other._itemOrigin
                Me._maxColumnWidth = other._maxColumnWidth
                Me._minColumnWidth = other._minColumnWidth
                Me._textIndentation = other._textIndentation
            End If
            MyBase.InitializeFrom(source)
        End Sub

#End Region

#Region "Value list owner"

        Private ReadOnly Property IValueListOwner_Control() As Control Implements IValueListOwner.Control
            Get
                If Me.DefaultOwner Is Nothing Then Return Nothing
                Return Me.DefaultOwner.GetControl(Nothing)
            End Get
        End Property

        Private ReadOnly Property IValueListOwner_SizeOfImages() As Size Implements IValueListOwner.SizeOfImages
            Get
                Return New Size(16, 16)
            End Get
        End Property

        Private ReadOnly Property IValueListOwner_EditControl() As Control Implements IValueListOwner.EditControl
            Get
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property IValueListOwner_ImageList() As ImageList Implements IValueListOwner.ImageList
            Get
                If Me.DefaultOwner Is Nothing Then Return Nothing
                Return Me.DefaultOwner.GetImageList(Nothing)
            End Get
        End Property

        Private ReadOnly Property IValueListOwner_IsDropDownList() As Boolean Implements IValueListOwner.IsDropDownList
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property IValueListOwner_ValueLists() As ValueListsCollection Implements IValueListOwner.ValueLists
            Get
                Return Nothing
            End Get
        End Property

        Private Sub IValueListOwner_OnCloseUp() Implements IValueListOwner.OnCloseUp
        End Sub

        Private Sub IValueListOwner_OnListGotFocus() Implements IValueListOwner.OnListGotFocus
        End Sub

        ''' <summary>The list's selection moved (its SelectedIndex was set): the element redraws.</summary>
        Private Sub IValueListOwner_OnSelectedItemChanged() Implements IValueListOwner.OnSelectedItemChanged
            If Me.ElementBeingEdited IsNot Nothing Then Me.ElementBeingEdited.DirtyChildElements(True)
        End Sub

        Private Sub IValueListOwner_OnSelectionChangeCommitted() Implements IValueListOwner.OnSelectionChangeCommitted
        End Sub

        Private Sub IValueListOwner_ResolveValueListAppearance(ByRef appData As AppearanceData, ByVal flags As AppearancePropFlags) Implements IValueListOwner.ResolveValueListAppearance
        End Sub

#End Region

#Region "Items and value"

        Friend Function GetList(ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As IValueList
            If owner Is Nothing Then Return Nothing
            Return owner.GetValueList(ownerContext)
        End Function

        ''' <summary>The index of the item with keyboard focus.</summary>
        Public Property FocusedIndex() As Integer
            Get
                Return Me._focusedIndex
            End Get
            Set(ByVal value As Integer)
                Me._focusedIndex = value
                If Me.ElementBeingEdited IsNot Nothing Then Me.ElementBeingEdited.Invalidate()
            End Set
        End Property

        ''' <summary>Setting the value checks the item with that data value (none when no item has it).</summary>
        Public Overrides Property Value() As Object
            Get
                Return MyBase.Value
            End Get
            Set(ByVal value As Object)
                Dim list As IValueList = Me.GetList(Me.Owner, Me.OwnerContext)
                If list IsNot Nothing Then
                    Dim index As Integer = -1
                    If value IsNot Nothing AndAlso Not TypeOf value Is DBNull Then list.GetText(value, index)
                    Me.CheckIndex(index)
                    Return
                End If
                MyBase.Value = value
            End Set
        End Property

        ''' <summary>Checks the item at index (-1: none) and makes its data value the editor's value.</summary>
        Friend Sub CheckIndex(ByVal index As Integer)
            Dim list As IValueList = Me.GetList(Me.Owner, Me.OwnerContext)
            If list Is Nothing Then Return
            Dim newValue As Object = If(index < 0, Nothing, list.GetValue(index))
            Me._focusedIndex = index
            If list.SelectedItemIndex = index AndAlso Object.Equals(MyBase.Value, newValue) Then Return
            list.SelectedItemIndex = index
            Me.SetEditValueInternal(newValue)
            Me.OnValueChanged()
            If Me.ElementBeingEdited IsNot Nothing Then Me.ElementBeingEdited.DirtyChildElements(True)
        End Sub

        Public Overrides Function DataValueToText(ByVal valueToConvert As Object, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As String
            Dim list As IValueList = Me.GetList(owner, ownerContext)
            If list IsNot Nothing AndAlso valueToConvert IsNot Nothing Then
                Dim index As Integer = -1
                Dim text As String = list.GetText(valueToConvert, index)
                If index >= 0 Then Return text
            End If
            Return MyBase.DataValueToText(valueToConvert, owner, ownerContext)
        End Function

        Public Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Space
                    Return True
            End Select
            Return False
        End Function

        Public Overrides Function Focus() As Boolean
            If Not Me.IsInEditMode Then Return False
            Dim control As Control = Me.Owner.GetControl(Me.OwnerContext)
            Return control IsNot Nothing AndAlso control.Focus()
        End Function

#End Region

        Public Overrides Function GetEmbeddableElement(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByVal includeEditElements As Boolean, ByVal reserveSpaceForEditElements As Boolean, ByVal drawOuterBorders As Boolean, ByVal isToolTip As Boolean, ByVal previousElement As EmbeddableUIElementBase) As EmbeddableUIElementBase
            Dim element As OptionSetEmbeddableUIElement = TryCast(previousElement, OptionSetEmbeddableUIElement)
            If element Is Nothing OrElse element.Editor IsNot Me Then element = New OptionSetEmbeddableUIElement(parentElement, owner, Me, ownerContext)
            element.Initialize(owner, Me, ownerContext, includeEditElements, reserveSpaceForEditElements, drawOuterBorders, isToolTip)
            Return element
        End Function

        Public Overrides Function GetEmbeddableElementType() As Type
            Return GetType(OptionSetEmbeddableUIElement)
        End Function
    End Class

    ''' <summary>The element of an OptionSetEditor: one radio item element per value list item.</summary>
    Public Class OptionSetEmbeddableUIElement
        Inherits EmbeddableUIElementBase

        Public Sub New(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal editor As EmbeddableEditorBase, ByVal ownerContext As Object)
            MyBase.New(parentElement, owner, editor, ownerContext)
        End Sub

        Protected Overrides Sub PositionChildElements()
            Me.childElementsCollection = Nothing
            Dim editor As OptionSetEditor = DirectCast(Me.Editor, OptionSetEditor)
            Dim list As IValueList = editor.GetList(Me.Owner, Me.OwnerContext)
            If list Is Nothing Then Return
            Dim rect As Rectangle = Me.RectInsideBorders
            Dim font As Font = If(Me.Control Is Nothing, System.Windows.Forms.Control.DefaultFont, Me.Control.Font)
            Dim height As Integer = Math.Max(16, font.Height + 2)
            Dim y As Integer = rect.Y + editor.ItemOrigin.Y
            Dim x As Integer = rect.X + editor.ItemOrigin.X
            For i As Integer = 0 To list.ItemCount - 1
                Dim item As New OptionSetItemUIElement(Me, i, list.GetText(i))
                item.Rect = New Rectangle(x, y, Math.Max(0, rect.Right - x), height)
                Me.ChildElements.Add(item)
                y += height + editor.VerticalItemSpacing
            Next
        End Sub

        ''' <summary>The radio button and text of one item; a click checks it.</summary>
        Public Class OptionSetItemUIElement
            Inherits UIElement

            Private ReadOnly _index As Integer
            Private ReadOnly _text As String

            Public Sub New(ByVal parent As OptionSetEmbeddableUIElement, ByVal index As Integer, ByVal text As String)
                MyBase.New(parent)
                Me._index = index
                Me._text = text
            End Sub

            Public ReadOnly Property Index() As Integer
                Get
                    Return Me._index
                End Get
            End Property

            Private ReadOnly Property OptionElement() As OptionSetEmbeddableUIElement
                Get
                    Return DirectCast(Me.Parent, OptionSetEmbeddableUIElement)
                End Get
            End Property

            Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
                Dim element As OptionSetEmbeddableUIElement = Me.OptionElement
                Dim list As IValueList = DirectCast(element.Editor, OptionSetEditor).GetList(element.Owner, element.OwnerContext)
                Dim isChecked As Boolean = list IsNot Nothing AndAlso list.SelectedItemIndex = Me._index
                Dim size As Integer = Math.Min(13, Me.Rect.Height)
                Dim box As New Rectangle(Me.Rect.X + 1, Me.Rect.Y + (Me.Rect.Height - size) \ 2, size, size)
                Dim state As ButtonState = If(isChecked, ButtonState.Checked, ButtonState.Normal)
                If Not Me.Enabled Then state = state Or ButtonState.Inactive
                ControlPaint.DrawRadioButton(drawParams.Graphics, box, state)
                Dim font As Font = If(Me.Control Is Nothing, System.Windows.Forms.Control.DefaultFont, Me.Control.Font)
                Dim indent As Integer = DirectCast(element.Editor, OptionSetEditor).TextIndentation
                Dim textRect As New Rectangle(box.Right + 3 + indent, Me.Rect.Y, Math.Max(0, Me.Rect.Right - box.Right - 3 - indent), Me.Rect.Height)
                TextRenderer.DrawText(drawParams.Graphics, Me._text, font, textRect, If(Me.Enabled, SystemColors.ControlText, SystemColors.GrayText), TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.Left)
            End Sub

            Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
                If e.Button <> MouseButtons.Left OrElse Not Me.Enabled Then Return False
                Dim element As OptionSetEmbeddableUIElement = Me.OptionElement
                Dim editor As OptionSetEditor = DirectCast(element.Editor, OptionSetEditor)
                If Not element.IsInEditMode Then editor.EnterEditMode(element)
                If element.IsInEditMode Then editor.CheckIndex(Me._index)
                Return True
            End Function
        End Class
    End Class

End Namespace
