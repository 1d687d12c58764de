' Stand-in for the control vendor's EditorWithText (Infragistics.Win), which is not in the code base.
' The text editor: outside edit mode its element draws the owner's value as text; in edit mode a TextBox over the
' element edits it, and the edited text is the editor's value. Drop-down editors build on it (the drop-down
' events and methods live here). Written from the callers in Infragistics.
' With the Editors family built, it carries editor buttons (EmbeddableEditorButtonBase of that family);
' without it, it derives from EmbeddableEditorBase directly.
Imports System.ComponentModel

Namespace Infragistics.Win

    Public Class EditorWithText
#If INFRAGISTICS_EDITORS Then
        Inherits Infragistics.Win.UltraWinEditors.EmbeddableEditorButtonBase
#Else
        Inherits EmbeddableEditorBase
#End If
        Implements IEmbeddableTextBoxListener

        Private _textBox As TextBox
        Private _acceptsReturn As Boolean
        Private _acceptsTab As Boolean
        Private _scrollBars As ScrollBars = ScrollBars.None
        Private _settingText As Boolean

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal defaultOwner As EmbeddableEditorOwnerBase)
            MyBase.New(defaultOwner)
        End Sub

#Region "Settings"

        Public Property AcceptsReturn() As Boolean
            Get
                Return Me._acceptsReturn
            End Get
            Set(ByVal value As Boolean)
                Me._acceptsReturn = value
                If Me._textBox IsNot Nothing Then Me._textBox.AcceptsReturn = value
            End Set
        End Property

        Public Property AcceptsTab() As Boolean
            Get
                Return Me._acceptsTab
            End Get
            Set(ByVal value As Boolean)
                Me._acceptsTab = value
                If Me._textBox IsNot Nothing Then Me._textBox.AcceptsTab = value
            End Set
        End Property

        Public Property ScrollBars() As ScrollBars
            Get
                Return Me._scrollBars
            End Get
            Set(ByVal value As ScrollBars)
                Me._scrollBars = value
            End Set
        End Property

        Protected Overrides Sub InitializeFrom(ByVal source As EmbeddableEditorBase)
            Dim other As EditorWithText = TryCast(source, EditorWithText)
            If other IsNot Nothing Then
                Me._acceptsReturn = other._acceptsReturn
                Me._acceptsTab = other._acceptsTab
                Me._scrollBars = other._scrollBars
                Me._textBox = Nothing
            End If
            MyBase.InitializeFrom(source)
        End Sub

        ''' <summary>Makes the resolved back colours solid, as a text box cannot show through.</summary>
        Public Shared Sub MakeAppearanceOpaque(ByRef appearance As AppearanceData)
            If Not appearance.BackColor.IsEmpty AndAlso appearance.BackColor.A < 255 Then appearance.BackColor = Color.FromArgb(255, appearance.BackColor)
            If Not appearance.BackColor2.IsEmpty AndAlso appearance.BackColor2.A < 255 Then appearance.BackColor2 = Color.FromArgb(255, appearance.BackColor2)
        End Sub

#End Region

#Region "Elements"

        Public Overrides Function GetEmbeddableElement(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByVal includeEditElements As Boolean, ByVal reserveSpaceForEditElements As Boolean, ByVal drawOuterBorders As Boolean, ByVal isToolTip As Boolean, ByVal previousElement As EmbeddableUIElementBase) As EmbeddableUIElementBase
            Dim element As EditorWithTextUIElement = TryCast(previousElement, EditorWithTextUIElement)
            If element Is Nothing OrElse element.Editor IsNot Me Then
                element = New EditorWithTextUIElement(parentElement, owner, Me, ownerContext)
            End If
            element.Initialize(owner, Me, ownerContext, includeEditElements, reserveSpaceForEditElements, drawOuterBorders, isToolTip)
            Return element
        End Function

        Public Overrides Function GetEmbeddableElementType() As Type
            Return GetType(EditorWithTextUIElement)
        End Function

        ''' <summary>The text element shows the owner's value, or the null text, with the password character.</summary>
        Protected Friend Overridable Function GetDisplayText(ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As String
            Dim text As String = Me.DataValueToText(owner.GetValue(ownerContext), owner, ownerContext)
            Dim passwordChar As Char = ControlChars.NullChar
            If text.Length > 0 AndAlso owner.GetPasswordChar(ownerContext, passwordChar) AndAlso passwordChar <> ControlChars.NullChar Then
                text = New String(passwordChar, text.Length)
            End If
            Return text
        End Function

        ''' <summary>True when element is being edited through the text box.</summary>
        Public Overridable Function DisplaysTextBoxWhenInEditMode(ByVal element As EmbeddableUIElementBase) As Boolean
            Return element IsNot Nothing AndAlso element.IsInEditMode
        End Function

#End Region

#Region "Edit mode"

        ''' <summary>The text box that edits the value while in edit mode.</summary>
        <Browsable(False)> _
        Public ReadOnly Property TextBox() As TextBox
            Get
                If Me._textBox Is Nothing Then
                    Me._textBox = New EditorTextBox(Me)
                    Me._textBox.BorderStyle = System.Windows.Forms.BorderStyle.None
                    AddHandler Me._textBox.TextChanged, AddressOf Me.OnTextBoxTextChanged
                    AddHandler Me._textBox.KeyDown, AddressOf Me.OnTextBoxKeyDown
                    AddHandler Me._textBox.KeyPress, AddressOf Me.OnTextBoxKeyPress
                    AddHandler Me._textBox.KeyUp, AddressOf Me.OnTextBoxKeyUp
                    AddHandler Me._textBox.Leave, AddressOf Me.OnTextBoxLeave
                End If
                Return Me._textBox
            End Get
        End Property

        ''' <summary>The text box of the editor: a key the editor's owner maps is an input key, so it reaches the editor
        ''' instead of the form's dialog key handling.</summary>
        Private Class EditorTextBox
            Inherits TextBox

            Private ReadOnly _editor As EditorWithText

            Friend Sub New(ByVal editor As EditorWithText)
                Me._editor = editor
            End Sub

            Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
                Dim owner As EmbeddableEditorOwnerBase = Me._editor.Owner
                If owner IsNot Nothing AndAlso owner.IsKeyMapped(keyData, Me._editor.ElementBeingEdited) Then Return True
                Return MyBase.IsInputKey(keyData)
            End Function
        End Class

        Protected Overrides Sub OnEnterEditMode(ByVal element As EmbeddableUIElementBase)
            Dim owner As EmbeddableEditorOwnerBase = element.Owner
            Dim ownerContext As Object = element.OwnerContext
            Dim control As Control = owner.GetControl(ownerContext)
            Dim tb As TextBox = Me.TextBox
            tb.AcceptsReturn = Me._acceptsReturn
            tb.AcceptsTab = Me._acceptsTab
            tb.Multiline = owner.IsMultiLine(ownerContext)
            tb.WordWrap = owner.WrapText(ownerContext)
            tb.ScrollBars = owner.GetTextBoxScrollBars(ownerContext)
            tb.ReadOnly = owner.IsReadOnly(ownerContext)
            tb.CharacterCasing = owner.GetCharacterCasing(ownerContext)
            Dim passwordChar As Char = ControlChars.NullChar
            owner.GetPasswordChar(ownerContext, passwordChar)
            tb.PasswordChar = passwordChar
            Dim maxLength As Integer = 0
            If owner.GetMaxLength(ownerContext, maxLength) AndAlso maxLength > 0 Then tb.MaxLength = maxLength Else tb.MaxLength = 32767
            If control IsNot Nothing Then
                tb.Font = control.Font
                tb.BackColor = control.BackColor
                tb.ForeColor = control.ForeColor
            End If
            Me._settingText = True
            Try
                Dim value As Object = Me.Value
                If value Is Nothing OrElse TypeOf value Is DBNull Then
                    tb.Text = String.Empty
                Else
                    tb.Text = Me.DataValueToText(value, owner, ownerContext)
                End If
            Finally
                Me._settingText = False
            End Try
            If control IsNot Nothing Then
                Me.PositionTextBox(element)
                If tb.Parent IsNot control Then control.Controls.Add(tb)
                tb.Visible = True
                If control.ContainsFocus OrElse control.Focused OrElse Me.EnteringEditFromMouseClick Then tb.Focus()
            End If
            MyBase.OnEnterEditMode(element)
        End Sub

        Protected Overrides Sub OnExitEditMode(ByVal applyChanges As Boolean)
            If Me._textBox IsNot Nothing Then
                Dim hadFocus As Boolean = Me._textBox.Focused
                Dim parent As Control = Me._textBox.Parent
                Me._textBox.Visible = False
                If parent IsNot Nothing Then
                    parent.Controls.Remove(Me._textBox)
                    If hadFocus Then
                        ' When the edit ends because the focus moves on (the Leave of a click elsewhere), the control it
                        ' moves to is already the form's active control and takes the keyboard the text box had.
                        Dim active As Control = DropDownManager.ActiveControlIn(parent)
                        If active IsNot parent AndAlso Not parent.Contains(active) Then
                            active.Focus()
                        ElseIf parent.CanFocus Then
                            parent.Focus()
                        End If
                    End If
                End If
            End If
            MyBase.OnExitEditMode(applyChanges)
        End Sub

        ''' <summary>Places the text box over the element's text area.</summary>
        Friend Sub PositionTextBox(ByVal element As EmbeddableUIElementBase)
            If Me._textBox Is Nothing OrElse element Is Nothing Then Return
            Dim rect As Rectangle = element.RectInsideBorders
            Dim textElement As EditorWithTextUIElement = TryCast(element, EditorWithTextUIElement)
            If textElement IsNot Nothing Then rect = textElement.TextRect
            If rect.Width <= 0 OrElse rect.Height <= 0 Then Return
            Dim height As Integer = rect.Height
            If Not Me._textBox.Multiline Then height = Math.Min(rect.Height, Me._textBox.PreferredHeight)
            Me._textBox.Bounds = New Rectangle(rect.X, rect.Y + Math.Max(0, (rect.Height - height) \ 2), rect.Width, height)
        End Sub

        Private Sub OnTextBoxTextChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Me._settingText OrElse Not Me.IsInEditMode Then Return
            Me.Value = Me.TextToValue(Me._textBox.Text)
        End Sub

        ''' <summary>The value typed text stands for: the text itself, or Nothing for empty text when nullable.</summary>
        Protected Overridable Function TextToValue(ByVal text As String) As Object
            If text.Length = 0 AndAlso Me.Owner IsNot Nothing AndAlso Me.Owner.IsNullable(Me.OwnerContext) Then Return DBNull.Value
            Return text
        End Function

        Private Sub OnTextBoxKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            Me.OnKeyDown(e)
            ' The listener an editor implements again (the calendar combo's) has the key before the drop-down keys here.
            If Not e.Handled Then DirectCast(Me, IEmbeddableTextBoxListener).OnKeyDown(e)
            If Not e.Handled Then Me.ListenerKeyDown(e)
        End Sub

        Private Sub OnTextBoxKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            Me.OnKeyPress(e)
        End Sub

        Private Sub OnTextBoxKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            Me.OnKeyUp(e)
        End Sub

        ''' <summary>The text box lost the focus to another control while editing: the listener closes its list and the
        ''' owner is told that its editor was left.</summary>
        Private Sub OnTextBoxLeave(ByVal sender As Object, ByVal e As EventArgs)
            If Not Me.IsInEditMode OrElse Me.IsExitingEditMode Then Return
            DirectCast(Me, IEmbeddableTextBoxListener).OnLeave()
            If Me.IsInEditMode Then Me.Owner.OnLeaveEditor(Me)
        End Sub

        Public Overrides ReadOnly Property CurrentEditText() As String
            Get
                If Me.IsInEditMode AndAlso Me._textBox IsNot Nothing Then Return Me._textBox.Text
                Return MyBase.CurrentEditText
            End Get
        End Property

        ''' <summary>Replaces the text being edited (the value follows it).</summary>
        Public Sub SetText(ByVal text As String)
            If Me.IsInEditMode Then Me.TextBox.Text = text
        End Sub

        Public Property SelectedText() As String
            Get
                If Me._textBox Is Nothing Then Return String.Empty
                Return Me._textBox.SelectedText
            End Get
            Set(ByVal value As String)
                If Me.IsInEditMode Then Me.TextBox.SelectedText = value
            End Set
        End Property

        Public Overrides ReadOnly Property SupportsSelectableText() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Property SelectionStart() As Integer
            Get
                If Me._textBox Is Nothing Then Return 0
                Return Me._textBox.SelectionStart
            End Get
            Set(ByVal value As Integer)
                If Me.IsInEditMode Then Me.TextBox.SelectionStart = value
            End Set
        End Property

        Public Overrides Property SelectionLength() As Integer
            Get
                If Me._textBox Is Nothing Then Return 0
                Return Me._textBox.SelectionLength
            End Get
            Set(ByVal value As Integer)
                If Me.IsInEditMode Then Me.TextBox.SelectionLength = value
            End Set
        End Property

        Public Sub SelectAll()
            If Me.IsInEditMode Then Me.TextBox.SelectAll()
        End Sub

        Public Overrides ReadOnly Property Focused() As Boolean
            Get
                Return Me.IsInEditMode AndAlso Me._textBox IsNot Nothing AndAlso Me._textBox.Focused
            End Get
        End Property

        Public Overrides ReadOnly Property CanFocus() As Boolean
            Get
                Return Me.IsInEditMode AndAlso Me._textBox IsNot Nothing AndAlso Me._textBox.CanFocus
            End Get
        End Property

        Public Overrides Function Focus() As Boolean
            If Not Me.CanFocus Then Return False
            Return Me._textBox.Focus()
        End Function

        Public Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Left, Keys.Right, Keys.Home, Keys.End
                    Return True
                Case Keys.Up, Keys.Down
                    Return Me._textBox IsNot Nothing AndAlso Me._textBox.Multiline
                Case Keys.Enter
                    Return Me._acceptsReturn
                Case Keys.Tab
                    Return Me._acceptsTab
            End Select
            Return False
        End Function

#End Region

#Region "Text box listener"

        ''' <summary>Whether the data filter converts in direction (Default when there is no filter).</summary>
        Friend Function CanHandleConversionInternal(ByVal direction As ConversionDirection) As DefaultableBoolean
            If Me.DataFilter Is Nothing Then Return DefaultableBoolean.Default
            Return DefaultableBoolean.True
        End Function

        ''' <summary>A key the control did not handle: F4 and Alt+Down drop a drop-down editor down or close it.</summary>
        Private Sub ListenerKeyDown(ByVal e As KeyEventArgs) Implements IEmbeddableTextBoxListener.OnKeyDown
            If Not Me.SupportsDropDown OrElse Not Me.IsInEditMode Then Return
            If e.KeyCode = Keys.F4 OrElse (e.KeyCode = Keys.Down AndAlso e.Alt) Then
                If Me.IsDroppedDown Then Me.CloseUp() Else Me.DropDown()
                e.Handled = True
            ElseIf e.KeyCode = Keys.Escape AndAlso Me.IsDroppedDown Then
                Me.CloseUp()
                e.Handled = True
            End If
        End Sub

        Private Sub ListenerLeave() Implements IEmbeddableTextBoxListener.OnLeave
            If Me.IsDroppedDown Then Me.CloseUp()
        End Sub

        Private Sub ListenerTextChanged() Implements IEmbeddableTextBoxListener.OnTextChanged
        End Sub

        Private Sub ListenerClick() Implements IEmbeddableTextBoxListener.OnClick
        End Sub

        Private Sub ListenerDoubleClick() Implements IEmbeddableTextBoxListener.OnDoubleClick
        End Sub

        Private Sub ListenerMouseDown(ByVal e As MouseEventArgs) Implements IEmbeddableTextBoxListener.OnMouseDown
        End Sub

        Private Sub ListenerMouseHover() Implements IEmbeddableTextBoxListener.OnMouseHover
        End Sub

        Private Sub ListenerMouseMove(ByVal e As MouseEventArgs) Implements IEmbeddableTextBoxListener.OnMouseMove
        End Sub

        Private Sub ListenerMouseUp(ByVal e As MouseEventArgs) Implements IEmbeddableTextBoxListener.OnMouseUp
        End Sub

#End Region

#Region "Drop down"

        Public Event SelectionChanged As EventHandler
        Public Event SelectionChangeCommitted As EventHandler
        Public Event BeforeDropDown As CancelEventHandler
        Public Event AfterDropDown As EventHandler
        Public Event AfterCloseUp As EventHandler

        ''' <summary>Called when the mouse wheel turns over the edit text box.</summary>
        Protected Overridable Sub OnTextBoxMouseWheel(ByVal e As MouseEventArgs)
        End Sub

        Protected Overridable Sub OnSelectionChanged(ByVal e As EventArgs)
            RaiseEvent SelectionChanged(Me, e)
        End Sub

        Protected Overridable Sub OnSelectionChangeCommitted(ByVal e As EventArgs)
            RaiseEvent SelectionChangeCommitted(Me, e)
        End Sub

        Protected Overridable Sub OnBeforeDropDown(ByVal e As CancelEventArgs)
            RaiseEvent BeforeDropDown(Me, e)
        End Sub

        Protected Overridable Sub OnAfterDropDown(ByVal e As EventArgs)
            RaiseEvent AfterDropDown(Me, e)
        End Sub

        Protected Overridable Sub OnAfterCloseUp(ByVal e As EventArgs)
            RaiseEvent AfterCloseUp(Me, e)
        End Sub

#End Region

#Region "Value and element (members derived editors override; written from the calendar combo editor)"

        ''' <summary>Sets the value being edited and shows it in the text box.</summary>
        Public Overridable Sub SetEditorValueInternal(ByVal newVal As Object)
            Me.Value = newVal
            If Me.IsInEditMode AndAlso Me._textBox IsNot Nothing Then
                Me._settingText = True
                Try
                    Me._textBox.Text = If(newVal Is Nothing OrElse TypeOf newVal Is DBNull, String.Empty, Me.DataValueToText(newVal, Me.Owner, Me.OwnerContext))
                Finally
                    Me._settingText = False
                End Try
            End If
        End Sub

        ''' <summary>The value the editor holds now.</summary>
        Protected Overridable Function GetEditorValue() As Object
            Return Me.Value
        End Function

        ''' <summary>Called for a key pressed in the owner's control while the editor is its active editor.</summary>
        Protected Overridable Sub OnOwnerKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        End Sub

        ''' <summary>Whether the owner's format string is used for the text while editing.</summary>
        Protected Overridable ReadOnly Property AppliesFormatStringWhenInEditMode() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>The text element being edited, if any.</summary>
        Protected Overridable ReadOnly Property EditorWithTextUIElement() As EditorWithTextUIElement
            Get
                Return TryCast(Me.ElementBeingEdited, EditorWithTextUIElement)
            End Get
        End Property

        ''' <summary>The accessible object of a text editor shown for one owner context.</summary>
        Public Class EditorWithTextAccessibleObject
            Inherits EmbeddableEditorAccessibleObject

            Public Sub New(ByVal parent As AccessibleObject, ByVal editor As EditorWithText, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object)
                MyBase.New(parent, editor, owner, ownerContext)
            End Sub

        End Class

#End Region

        Protected Overrides Sub OnDispose()
            MyBase.OnDispose()
            If Me._textBox IsNot Nothing Then
                Me._textBox.Dispose()
                Me._textBox = Nothing
            End If
        End Sub

    End Class

End Namespace
