' Stand-in for the control vendor's EditorWithMask (Infragistics.Win; its accessibility helper part is in
' stubs/Infragistics/ColorTablesAndParts.vb), which is not in the code base. The masked editor: the owner's mask (through
' GetMaskInfo) decides what can be typed and how the value shows; the value is read from the typed input as the
' owner's data type. In edit mode a text box over the element shows the input with prompt characters and takes
' keys through the mask. Written from the callers in Infragistics.
' With the Editors family built, it carries editor buttons (EmbeddableEditorButtonBase of that family).
Imports System.ComponentModel
Imports System.Globalization
Imports Infragistics.Win.UltraWinMaskedEdit

Namespace Infragistics.Win

    Partial Public Class EditorWithMask
#If INFRAGISTICS_EDITORS Then
        Inherits Infragistics.Win.UltraWinEditors.EmbeddableEditorButtonBase
#Else
        Inherits EmbeddableEditorBase
#End If

        Private _maskInfo As MaskInfo
        Private _textBox As TextBox
        Private _updatingTextBox As Boolean
        Private _caret As Integer
        Private _selectionLength As Integer
        Private _spinWrap As Boolean
        Private _spinButtonDisplayStyle As SpinButtonDisplayStyle = SpinButtonDisplayStyle.None
        Private _selectedTextForeColor As Color = Color.Empty
        Private _selectedTextBackColor As Color = Color.Empty
        Private _tabNavigation As MaskedEditTabNavigation = MaskedEditTabNavigation.NextSection
        Private _insertMode As Boolean = True
        Private _allowShiftingAcrossSections As Boolean = True
        Private _displayNullTextWhenNotFocused As Boolean
        Private _keyActionMappings As KeyActionMappings

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal defaultOwner As EmbeddableEditorOwnerBase)
            MyBase.New(defaultOwner)
        End Sub

#Region "Settings"

        Public Property SpinWrap() As Boolean
            Get
                Return Me._spinWrap
            End Get
            Set(ByVal value As Boolean)
                Me._spinWrap = value
            End Set
        End Property

        Public Property SpinButtonDisplayStyle() As SpinButtonDisplayStyle
            Get
                Return Me._spinButtonDisplayStyle
            End Get
            Set(ByVal value As SpinButtonDisplayStyle)
                Me._spinButtonDisplayStyle = value
            End Set
        End Property

        Public Property SelectedTextForeColor() As Color
            Get
                Return Me._selectedTextForeColor
            End Get
            Set(ByVal value As Color)
                Me._selectedTextForeColor = value
            End Set
        End Property

        Public Property SelectedTextBackColor() As Color
            Get
                Return Me._selectedTextBackColor
            End Get
            Set(ByVal value As Color)
                Me._selectedTextBackColor = value
            End Set
        End Property

        Public Property TabNavigation() As MaskedEditTabNavigation
            Get
                Return Me._tabNavigation
            End Get
            Set(ByVal value As MaskedEditTabNavigation)
                Me._tabNavigation = value
            End Set
        End Property

        Public Property InsertMode() As Boolean
            Get
                Return Me._insertMode
            End Get
            Set(ByVal value As Boolean)
                Me._insertMode = value
            End Set
        End Property

        Public Sub ToggleInsertMode()
            Me._insertMode = Not Me._insertMode
        End Sub

        Public Property AllowShiftingAcrossSections() As Boolean
            Get
                Return Me._allowShiftingAcrossSections
            End Get
            Set(ByVal value As Boolean)
                Me._allowShiftingAcrossSections = value
            End Set
        End Property

        Public Property DisplayNullTextWhenNotFocused() As Boolean
            Get
                Return Me._displayNullTextWhenNotFocused
            End Get
            Set(ByVal value As Boolean)
                Me._displayNullTextWhenNotFocused = value
            End Set
        End Property

        Public ReadOnly Property KeyActionMappings() As KeyActionMappings
            Get
                If Me._keyActionMappings Is Nothing Then
                    Me._keyActionMappings = New KeyActionMappings()
                    Me._keyActionMappings.LoadDefaultMappings()
                End If
                Return Me._keyActionMappings
            End Get
        End Property

        Public ReadOnly Property CurrentState() As MaskedEditState
            Get
                Dim state As MaskedEditState = MaskedEditState.None
                If Me.IsInEditMode Then state = state Or MaskedEditState.InEdit
                If Me.SelectionLength > 0 Then state = state Or MaskedEditState.HasSelection
                If Me._insertMode Then state = state Or MaskedEditState.InsertMode
                If Me.SelectionStart = 0 Then state = state Or MaskedEditState.FirstCharacter
                If Me.SelectionStart >= Me.Mask.DisplayLength Then state = state Or MaskedEditState.LastCharacter
                Return state
            End Get
        End Property

        Protected Overrides Sub InitializeFrom(ByVal source As EmbeddableEditorBase)
            Dim other As EditorWithMask = TryCast(source, EditorWithMask)
            If other IsNot Nothing Then
                Me._spinWrap = other._spinWrap
                Me._spinButtonDisplayStyle = other._spinButtonDisplayStyle
                Me._tabNavigation = other._tabNavigation
                Me._insertMode = other._insertMode
                Me._allowShiftingAcrossSections = other._allowShiftingAcrossSections
                Me._displayNullTextWhenNotFocused = other._displayNullTextWhenNotFocused
                Me._maskInfo = Nothing
                Me._textBox = Nothing
                Me._keyActionMappings = Nothing
            End If
            MyBase.InitializeFrom(source)
        End Sub

#End Region

#Region "Masks"

        ''' <summary>True when mask can edit values of dataType (numbers need a number mask, whole numbers one
        ''' without fraction digits, dates a date mask).</summary>
        Public Shared Function IsMaskValidForDataType(ByVal dataType As Type, ByVal mask As String, ByVal culture As CultureInfo) As Boolean
            If dataType Is Nothing OrElse String.IsNullOrEmpty(mask) Then Return True
            Dim info As New MaskInfo(mask, culture)
            Dim t As Type = If(Nullable.GetUnderlyingType(dataType), dataType)
            Select Case Type.GetTypeCode(t)
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                    Return info.IsNumeric AndAlso info.FractionDigits = 0
                Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    Return info.IsNumeric
                Case TypeCode.DateTime
                    Return info.DateFormat IsNot Nothing
            End Select
            Return True
        End Function

        Public Function CalcDefaultDateMask(ByVal culture As CultureInfo) As String
            Return MaskInfo.DefaultDateMask(If(culture, CultureInfo.CurrentCulture))
        End Function

        Public Function CalcDefaultTimeMask(ByVal culture As CultureInfo) As String
            Return MaskInfo.DefaultTimeMask(If(culture, CultureInfo.CurrentCulture))
        End Function

        ''' <summary>The default mask for values of dataType.</summary>
        Public Function GetMaskForType(ByVal dataType As Type, ByVal culture As CultureInfo) As String
            If dataType Is Nothing Then Return String.Empty
            Dim t As Type = If(Nullable.GetUnderlyingType(dataType), dataType)
            Select Case Type.GetTypeCode(t)
                Case TypeCode.Byte, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64
                    Return "nnnnnnnnn"
                Case TypeCode.SByte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64
                    Return "-nnnnnnnnn"
                Case TypeCode.Single, TypeCode.Double
                    Return "-nnnnnnnnn.nnnn"
                Case TypeCode.Decimal
                    Return "-nnnnnnnnn.nn"
                Case TypeCode.DateTime
                    Return Me.CalcDefaultDateMask(culture)
            End Select
            Return String.Empty
        End Function

        Private Function GetCulture(ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As CultureInfo
            Dim format As String = Nothing
            Dim provider As IFormatProvider = Nothing
            If owner IsNot Nothing Then owner.GetFormatInfo(ownerContext, format, provider)
            Dim culture As CultureInfo = TryCast(provider, CultureInfo)
            Return If(culture, CultureInfo.CurrentCulture)
        End Function

        ''' <summary>A mask engine for the owner's mask (empty input).</summary>
        Private Function CreateMask(ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByRef dataMode As MaskMode, ByRef displayMode As MaskMode) As MaskInfo
            Dim mask As String = Nothing
            Dim clipMode As MaskMode = MaskMode.Raw
            dataMode = MaskMode.Raw
            displayMode = MaskMode.IncludeLiterals
            Dim culture As CultureInfo = Me.GetCulture(owner, ownerContext)
            If owner IsNot Nothing Then owner.GetMaskInfo(ownerContext, mask, dataMode, displayMode, clipMode)
            If String.IsNullOrEmpty(mask) AndAlso owner IsNot Nothing Then mask = Me.GetMaskForType(owner.GetDataType(ownerContext), culture)
            If String.IsNullOrEmpty(mask) Then mask = New String("&"c, 255)
            Dim info As New MaskInfo(mask, culture)
            Dim c As Char
            If owner IsNot Nothing AndAlso owner.GetPromptChar(ownerContext, c) Then info.PromptChar = c
            If owner IsNot Nothing AndAlso owner.GetPadChar(ownerContext, c) Then info.PadChar = c
            Return info
        End Function

        ''' <summary>The mask of the current owner, kept with its input while the owner's mask stays the same.</summary>
        Friend ReadOnly Property Mask() As MaskInfo
            Get
                Dim dataMode, displayMode As MaskMode
                Dim fresh As MaskInfo = Me.CreateMask(Me.Owner, Me.OwnerContext, dataMode, displayMode)
                If Me._maskInfo Is Nothing OrElse Me._maskInfo.Mask <> fresh.Mask Then
                    If Me._maskInfo IsNot Nothing AndAlso Not Me._maskInfo.IsEmpty Then fresh.SetText(Me._maskInfo.GetText(MaskMode.IncludeLiterals))
                    Me._maskInfo = fresh
                Else
                    Me._maskInfo.PromptChar = fresh.PromptChar
                    Me._maskInfo.PadChar = fresh.PadChar
                End If
                Return Me._maskInfo
            End Get
        End Property

        Public ReadOnly Property Sections() As SectionsCollection
            Get
                Dim list As New List(Of String)()
                Dim current As New System.Text.StringBuilder()
                Dim section As Integer = -1
                For Each p As MaskInfo.Position In Me.Mask.Positions
                    If p.Kind = MaskInfo.CharKind.Literal Then Continue For
                    If p.Section <> section AndAlso section >= 0 Then
                        list.Add(current.ToString())
                        current.Length = 0
                    End If
                    section = p.Section
                    If p.Value <> ControlChars.NullChar Then current.Append(p.Value)
                Next
                If section >= 0 Then list.Add(current.ToString())
                Return New SectionsCollection(list)
            End Get
        End Property

        Public ReadOnly Property DisplayChars() As DisplayCharsCollection
            Get
                Return New DisplayCharsCollection(Me.Mask.GetText(MaskMode.IncludeBoth).ToCharArray())
            End Get
        End Property

#End Region

#Region "Text and value"

        ''' <summary>The typed input in mode.</summary>
        Public Function GetText(ByVal mode As MaskMode) As String
            Return Me.Mask.GetText(mode)
        End Function

        ''' <summary>Types text into the mask from the start, as the user would.</summary>
        Public Sub SetText(ByVal text As String)
            Dim info As MaskInfo = Me.Mask
            If Not info.SetText(text) Then Me.OnInvalidChar(New InvalidCharEventArgs(ControlChars.NullChar, 0))
            Me._caret = info.DisplayLength
            Me._selectionLength = 0
            Me.InputChanged()
        End Sub

        Public Overrides Property Value() As Object
            Get
                Dim owner As EmbeddableEditorOwnerBase = Me.Owner
                Dim dataType As Type = If(owner Is Nothing, GetType(String), owner.GetDataType(Me.OwnerContext))
                Dim dataMode, displayMode As MaskMode
                Me.CreateMask(owner, Me.OwnerContext, dataMode, displayMode)
                Dim result As Object = Me.Mask.GetValue(dataType, dataMode)
                If result Is Nothing Then Return DBNull.Value
                Return result
            End Get
            Set(ByVal value As Object)
                Me.Mask.SetValue(value)
                Me._caret = 0
                Me._selectionLength = 0
                Me.InputChanged()
            End Set
        End Property

        Public Overrides ReadOnly Property IsValid() As Boolean
            Get
                Try
                    Dim v As Object = Me.Value
                    Return True
                Catch ex As FormatException
                    Return False
                Catch ex As InvalidCastException
                    Return False
                Catch ex As OverflowException
                    Return False
                End Try
            End Get
        End Property

        Public Overrides ReadOnly Property CurrentEditText() As String
            Get
                Return Me.GetText(MaskMode.IncludeBoth)
            End Get
        End Property

        ''' <summary>The owner's value as its mask displays it.</summary>
        Public Overrides Function DataValueToText(ByVal valueToConvert As Object, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As String
            If valueToConvert Is Nothing OrElse TypeOf valueToConvert Is DBNull Then Return MyBase.DataValueToText(valueToConvert, owner, ownerContext)
            Dim dataMode, displayMode As MaskMode
            Dim info As MaskInfo = Me.CreateMask(owner, ownerContext, dataMode, displayMode)
            Try
                info.SetValue(valueToConvert)
            Catch ex As FormatException
                Return valueToConvert.ToString()
            Catch ex As InvalidCastException
                Return valueToConvert.ToString()
            End Try
            Return info.GetText(displayMode)
        End Function

        Private Sub InputChanged()
            Me.UpdateTextBox()
            Me.OnValueChanged()
        End Sub

        Public Event InvalidChar As InvalidCharEventHandler
        Public Event InvalidOperation As InvalidOperationEventHandler

        Protected Overridable Sub OnInvalidChar(ByVal e As InvalidCharEventArgs)
            RaiseEvent InvalidChar(Me, e)
        End Sub

        Protected Overridable Sub OnInvalidOperation(ByVal e As InvalidOperationEventArgs)
            RaiseEvent InvalidOperation(Me, e)
        End Sub

        Public Sub Beep()
            Microsoft.VisualBasic.Interaction.Beep()
        End Sub

#End Region

#Region "Typing"

        Public Overrides ReadOnly Property SupportsSelectableText() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Property SelectionStart() As Integer
            Get
                If Me._textBox IsNot Nothing AndAlso Me.IsInEditMode Then Return Me._textBox.SelectionStart
                Return Me._caret
            End Get
            Set(ByVal value As Integer)
                Me._caret = Math.Max(0, value)
                If Me._textBox IsNot Nothing AndAlso Me.IsInEditMode Then Me._textBox.SelectionStart = Me._caret
            End Set
        End Property

        Public Overrides Property SelectionLength() As Integer
            Get
                If Me._textBox IsNot Nothing AndAlso Me.IsInEditMode Then Return Me._textBox.SelectionLength
                Return Me._selectionLength
            End Get
            Set(ByVal value As Integer)
                Me._selectionLength = Math.Max(0, value)
                If Me._textBox IsNot Nothing AndAlso Me.IsInEditMode Then Me._textBox.SelectionLength = Me._selectionLength
            End Set
        End Property

        Public Property SelectedText() As String
            Get
                Dim text As String = Me.GetText(MaskMode.IncludeBoth)
                Dim start As Integer = Math.Min(Me.SelectionStart, text.Length)
                Return text.Substring(start, Math.Min(Me.SelectionLength, text.Length - start))
            End Get
            Set(ByVal value As String)
                Me.DeleteSelection()
                Dim caret As Integer = Me.SelectionStart
                For Each c As Char In If(value, String.Empty)
                    Dim nextCaret As Integer = Me.Mask.InputChar(c, caret)
                    If nextCaret >= 0 Then caret = nextCaret
                Next
                Me._caret = caret
                Me._selectionLength = 0
                Me.InputChanged()
            End Set
        End Property

        Public Sub SelectAll()
            Me.SelectionStart = 0
            Me.SelectionLength = Me.Mask.DisplayLength
        End Sub

        ''' <summary>Types c at the caret; refused characters raise InvalidChar. True when c was taken.</summary>
        Public Function ProcessChar(ByVal c As Char) As Boolean
            Me.DeleteSelection()
            Dim caret As Integer = Me.SelectionStart
            Dim nextCaret As Integer = Me.Mask.InputChar(c, caret)
            If nextCaret < 0 Then
                Me.OnInvalidChar(New InvalidCharEventArgs(c, caret))
                Return False
            End If
            Me._caret = nextCaret
            Me._selectionLength = 0
            Me.InputChanged()
            Return True
        End Function

        Private Function DeleteSelection() As Boolean
            Dim length As Integer = Me.SelectionLength
            If length <= 0 Then Return False
            Dim start As Integer = Me.SelectionStart
            For i As Integer = start + length - 1 To start Step -1
                Me.Mask.DeleteChar(i, False)
            Next
            Me._caret = start
            Me._selectionLength = 0
            If Me._textBox IsNot Nothing Then Me._textBox.SelectionLength = 0
            Return True
        End Function

        ''' <summary>Deletes the selection, else the character at the caret. False when there was nothing to delete.</summary>
        Public Function Delete() As Boolean
            Dim before As String = Me.GetText(MaskMode.IncludeBoth)
            If Not Me.DeleteSelection() Then Me._caret = Me.Mask.DeleteChar(Me.SelectionStart, False)
            Me.InputChanged()
            Return before <> Me.GetText(MaskMode.IncludeBoth)
        End Function

        Private Sub Backspace()
            If Not Me.DeleteSelection() Then Me._caret = Me.Mask.DeleteChar(Me.SelectionStart, True)
            Me.InputChanged()
        End Sub

        Public Sub Copy()
            Dim text As String = Me.SelectedText
            If text.Length > 0 Then Clipboard.SetText(text)
        End Sub

        Public Sub Cut()
            Me.Copy()
            Me.Delete()
        End Sub

        Public Sub Paste()
            If Not Clipboard.ContainsText() Then
                Me.OnInvalidOperation(New InvalidOperationEventArgs(MaskedEditAction.Paste))
                Return
            End If
            Me.SelectedText = Clipboard.GetText()
        End Sub

        ''' <summary>Performs a mapped action; False when it cannot be done in the current state.</summary>
        Public Function PerformAction(ByVal actionCode As MaskedEditAction, ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            If Not Me.KeyActionMappings.IsActionAllowed(actionCode, CLng(Me.CurrentState)) Then
                Me.OnInvalidOperation(New InvalidOperationEventArgs(actionCode))
                Return False
            End If
            Select Case actionCode
                Case MaskedEditAction.PrevCharacter
                    Me.SelectionStart = Math.Max(0, Me.SelectionStart - 1)
                Case MaskedEditAction.NextCharacter
                    Me.SelectionStart = Math.Min(Me.Mask.DisplayLength, Me.SelectionStart + 1)
                Case MaskedEditAction.FirstCharacter
                    Me.SelectionStart = 0
                Case MaskedEditAction.LastCharacter
                    Me.SelectionStart = Me.Mask.DisplayLength
                Case MaskedEditAction.Delete
                    Me.Delete()
                Case MaskedEditAction.Backspace
                    Me.Backspace()
                Case MaskedEditAction.Copy
                    Me.Copy()
                Case MaskedEditAction.Cut
                    Me.Cut()
                Case MaskedEditAction.Paste
                    Me.Paste()
                Case MaskedEditAction.SelectAll
                    Me.SelectAll()
                Case MaskedEditAction.ToggleInsertMode
                    Me.ToggleInsertMode()
                Case Else
                    Return False
            End Select
            Return True
        End Function

        Public Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Return Me.KeyActionMappings.IsKeyMapped(keyData, CLng(Me.CurrentState))
        End Function

#End Region

#Region "Elements and edit mode"

        Public Overrides Function GetEmbeddableElement(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByVal includeEditElements As Boolean, ByVal reserveSpaceForEditElements As Boolean, ByVal drawOuterBorders As Boolean, ByVal isToolTip As Boolean, ByVal previousElement As EmbeddableUIElementBase) As EmbeddableUIElementBase
            Dim element As EditorWithMaskEmbeddableUIElement = TryCast(previousElement, EditorWithMaskEmbeddableUIElement)
            If element Is Nothing OrElse element.Editor IsNot Me Then element = New EditorWithMaskEmbeddableUIElement(parentElement, owner, Me, ownerContext)
            element.Initialize(owner, Me, ownerContext, includeEditElements, reserveSpaceForEditElements, drawOuterBorders, isToolTip)
            Return element
        End Function

        Public Overrides Function GetEmbeddableElementType() As Type
            Return GetType(EditorWithMaskEmbeddableUIElement)
        End Function

        ''' <summary>What the element shows: in edit mode the input with prompts, else the owner's value.</summary>
        Friend Function GetDisplayText(ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As String
            Return Me.DataValueToText(owner.GetValue(ownerContext), owner, ownerContext)
        End Function

        Friend ReadOnly Property EditTextBox() As TextBox
            Get
                Return Me._textBox
            End Get
        End Property

        Protected Overrides Sub OnEnterEditMode(ByVal element As EmbeddableUIElementBase)
            Me._maskInfo = Nothing
            Dim value As Object = element.Owner.GetValue(element.OwnerContext)
            Me.Mask.SetValue(value)
            Me._caret = 0
            Me._selectionLength = 0
            Dim control As Control = element.Owner.GetControl(element.OwnerContext)
            If control IsNot Nothing Then
                If Me._textBox Is Nothing Then
                    Me._textBox = New TextBox()
                    Me._textBox.BorderStyle = System.Windows.Forms.BorderStyle.None
                    AddHandler Me._textBox.KeyPress, AddressOf Me.OnTextBoxKeyPress
                    AddHandler Me._textBox.KeyDown, AddressOf Me.OnTextBoxKeyDown
                End If
                Me._textBox.Font = control.Font
                Me._textBox.ReadOnly = element.Owner.IsReadOnly(element.OwnerContext)
                Me.UpdateTextBox()
                Me.PositionTextBox(element)
                If Me._textBox.Parent IsNot control Then control.Controls.Add(Me._textBox)
                Me._textBox.Visible = True
                If control.ContainsFocus OrElse control.Focused Then Me._textBox.Focus()
                Me._textBox.SelectionStart = 0
            End If
            MyBase.OnEnterEditMode(element)
        End Sub

        Protected Overrides Sub OnExitEditMode(ByVal applyChanges As Boolean)
            If Me._textBox IsNot Nothing Then
                Dim parent As Control = Me._textBox.Parent
                Dim hadFocus As Boolean = Me._textBox.Focused
                Me._textBox.Visible = False
                If parent IsNot Nothing Then
                    parent.Controls.Remove(Me._textBox)
                    If hadFocus AndAlso parent.CanFocus Then parent.Focus()
                End If
            End If
            MyBase.OnExitEditMode(applyChanges)
        End Sub

        Friend Sub PositionTextBox(ByVal element As EmbeddableUIElementBase)
            If Me._textBox Is Nothing OrElse element Is Nothing Then Return
            Dim rect As Rectangle = element.RectInsideBorders
            Dim maskElement As EditorWithMaskEmbeddableUIElement = TryCast(element, EditorWithMaskEmbeddableUIElement)
            If maskElement IsNot Nothing Then rect = maskElement.TextRect
            If rect.Width <= 0 OrElse rect.Height <= 0 Then Return
            Dim height As Integer = Math.Min(rect.Height, Me._textBox.PreferredHeight)
            Me._textBox.Bounds = New Rectangle(rect.X, rect.Y + Math.Max(0, (rect.Height - height) \ 2), rect.Width, height)
        End Sub

        Private Sub UpdateTextBox()
            If Me._textBox Is Nothing OrElse Not Me.IsInEditMode Then Return
            Me._updatingTextBox = True
            Try
                Me._textBox.Text = Me.GetText(MaskMode.IncludeBoth)
                Me._textBox.SelectionStart = Math.Min(Me._caret, Me._textBox.TextLength)
                Me._textBox.SelectionLength = 0
            Finally
                Me._updatingTextBox = False
            End Try
        End Sub

        Private Sub OnTextBoxKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            Me.OnKeyPress(e)
            If e.Handled Then Return
            e.Handled = True
            If Char.IsControl(e.KeyChar) OrElse Me._textBox.ReadOnly Then Return
            Me.ProcessChar(e.KeyChar)
        End Sub

        Private Sub OnTextBoxKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            Me.OnKeyDown(e)
            If e.Handled Then Return
            Select Case e.KeyCode
                Case Keys.Delete
                    If Not Me._textBox.ReadOnly Then Me.PerformAction(MaskedEditAction.Delete, e.Shift, e.Control)
                    e.Handled = True
                Case Keys.Back
                    If Not Me._textBox.ReadOnly Then Me.PerformAction(MaskedEditAction.Backspace, e.Shift, e.Control)
                    e.Handled = True
                    e.SuppressKeyPress = True
                Case Keys.V, Keys.X
                    If e.Control AndAlso Not Me._textBox.ReadOnly Then
                        Me.PerformAction(If(e.KeyCode = Keys.V, MaskedEditAction.Paste, MaskedEditAction.Cut), e.Shift, e.Control)
                        e.Handled = True
                        e.SuppressKeyPress = True
                    End If
            End Select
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

        Protected Overrides Sub OnDispose()
            MyBase.OnDispose()
            If Me._textBox IsNot Nothing Then
                Me._textBox.Dispose()
                Me._textBox = Nothing
            End If
        End Sub

#End Region

    End Class

End Namespace
