' Restricts typing in a TextBox subclass to a mask held by a MaskCharsManager, and defines the
' per-position character classes that mask is built from. Keys are intercepted in IsInputKey and
' IsInputChar: navigation, deletion and clipboard keys edit the manager's items directly, and
' printable characters are written into the selected MaskedChar, after which the displayed text is
' rebuilt from MaskManager.Text. Every text change then passes through OnTextChanged into
' SetEditValue, which raises the cancellable EditValueChanging and then EditValueChanged unless
' events are locked. The enableValueChanging and textChanging flags let the text be rewritten
' without re-entering that path. When MaskType is None, the mask logic is bypassed and the control
' behaves as a plain text box whose text is the edit value.
Imports System
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Collections
Imports System.Windows.Forms.Design
Imports System.Drawing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Mask

Namespace DevExpress.XtraEditors.Mask
#Region "MaskBox"
    ''' <summary>
    ''' While a mask is active, the caret is kept as a one-character selection over the current mask
    ''' position, so typing overwrites that position instead of inserting.
    ''' </summary>
    <ToolboxItem(False), DefaultProperty("EditValue")> _
    Public Class MaskBox
        Inherits TextBox


        ''' <summary>
        ''' Native beep used only when a typed character is rejected by the mask and
        ''' MaskData.BeepOnError is set.
        ''' </summary>
        <DllImport("USER32.dll", EntryPoint:="MessageBeep")> _
        Private Shared Function MessageBeep(ByVal type As Integer) As Boolean
        End Function

#Region "Members"

        ''' <summary>
        ''' Nesting counter for LockEvents/UnlockEvents; any nonzero value suppresses
        ''' EditValueChanging, EditValueChanged and the base TextChanged. Calls must be paired,
        ''' because an extra UnlockEvents leaves the count negative, which IsEventsLocked also
        ''' treats as locked.
        ''' </summary>
        Private lockEventsCount As Integer = 0
        ''' <summary>
        ''' Result of the last HandleInputKey call, read afterwards by ProcessDialogKey to decide
        ''' whether to swallow the key.
        ''' </summary>
        Private keyHandled As Boolean = False
        ''' <summary>
        ''' Result of the last HandleInputChar call, read afterwards by ProcessDialogChar in the
        ''' same way.
        ''' </summary>
        Private charHandled As Boolean = False
        ''' <summary>
        ''' Committed value; with a mask it holds MaskManager.SaveLiteralText from the last accepted
        ''' change, so it can differ from the displayed Text.
        ''' </summary>
        Private editValueText As String = String.Empty
        ''' <summary>
        ''' While False, SetEditValue ignores every change; SetTextWithoutValue clears it around
        ''' display-only text updates.
        ''' </summary>
        Private enableValueChanging As Boolean = True
        Private showValidatingFormValue As Boolean = True
        ''' <summary>
        ''' Re-entrancy guard for OnTextChanged, which rewrites Text itself; OnValidated also sets
        ''' it so its final text is not parsed again.
        ''' </summary>
        Private textChanging As Boolean = False
        ''' <summary>
        ''' Cached Text.Length, refreshed at the top of every OnTextChanged call, including
        ''' re-entrant ones; the navigation and selection bounds use it.
        ''' </summary>
        Private currentTextLength As Integer = 0


        ''' <summary>
        ''' Created lazily by the MaskManager property, which also hooks its MaskData.AfterChange.
        ''' </summary>
        Private maskManagerField As MaskCharsManager
        ''' <summary>
        ''' Text saved at the last successful validation; Escape and the Cancel answer of the
        ''' validation prompt restore it, and ResetTextView clears it.
        ''' </summary>
        Private prevText As String

        ''' <summary>
        ''' Selection captured in OnKeyDown so ResetTextCore can put it back after a vetoed edit
        ''' replaces the text.
        ''' </summary>
        Private oldSelectionStart As Integer = 0
        Private oldSelectionLength As Integer = 0


        ''' <summary>
        ''' When True, a failed mask validation asks the user through OnValidateErrorOccured instead
        ''' of cancelling outright.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DefaultValue(True)> _
        Public Property ShowValidatingForm() As Boolean
            Get
                Return showValidatingFormValue
            End Get
            Set(ByVal value As Boolean)
                showValidatingFormValue = value
            End Set
        End Property
#End Region

#Region "Properties"

        <DefaultValue(0)> _
        Public Overrides Property MaxLength() As Integer
            Get
                Return MyBase.MaxLength
            End Get
            Set(ByVal value As Integer)
                ' Only honoured without a mask; with a mask, ValidateProperties forces 0 and
                ' assignments are ignored. The text is then redisplayed from EditValue without
                ' raising value events.
                If IsEmptyMask Then
                    MyBase.MaxLength = value
                    SetTextWithoutValue(Me.EditValue)
                End If
            End Set
        End Property

        <DefaultValue(System.Windows.Forms.CharacterCasing.Normal)> _
        Public Overloads Property CharacterCasing() As System.Windows.Forms.CharacterCasing
            Get
                Return MyBase.CharacterCasing
            End Get
            Set(ByVal value As System.Windows.Forms.CharacterCasing)
                ' Same rule as MaxLength: casing is only changeable without a mask, because
                ' ValidateProperties resets it to Normal otherwise.
                If IsEmptyMask Then
                    MyBase.CharacterCasing = value
                    SetTextWithoutValue(Me.EditValue)
                End If
            End Set
        End Property

        Public Overloads Property SelectionStart() As Integer
            Get
                Return MyBase.SelectionStart
            End Get
            Set(ByVal avalue As Integer)
                ' Accepts 0 through currentTextLength inclusive and ignores unchanged values. With
                ' text length 5, position 5 is allowed as the caret after the end, but
                ' SetSelectionLength selects nothing there because 5 is not less than 5.
                If (avalue >= 0) AndAlso (avalue <= currentTextLength) AndAlso (avalue <> MyBase.SelectionStart) Then
                    MyBase.SelectionStart = avalue
                    If Not IsEmptyMask Then
                        SetSelectionLength()
                    End If
                End If
            End Set
        End Property

        <Browsable(True), Category("Mask"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property MaskData() As MaskData
            Get
                Return Me.MaskManager.MaskData
            End Get
            Set(ByVal value As MaskData)
                ' The AfterChange handler moves from the old MaskData to the new one, so only the
                ' current object's changes reach maskData_AfterChange; the text is then
                ' re-rendered and casing/length are enforced for the new mask.
                RemoveHandler Me.MaskManager.MaskData.AfterChange, New ChangeEventHandler(AddressOf maskData_AfterChange)
                Me.MaskManager.MaskData = value
                AddHandler Me.MaskManager.MaskData.AfterChange, New ChangeEventHandler(AddressOf maskData_AfterChange)
                ResetTextView()
                ValidateProperties()
            End Set
        End Property

        <Category("Mask")> _
        Public Property EditValue() As String
            Get
                Return editValueText
            End Get
            Set(ByVal aValue As String)
                ' Stored before rendering. Setting Text inside SetTextWithoutValue still runs
                ' OnTextChanged, but SetEditValue does nothing there, so assigning EditValue never
                ' raises EditValueChanging or EditValueChanged.
                editValueText = aValue
                If IsEmptyMask Then
                    SetTextWithoutValue(aValue)
                Else
                    Me.MaskManager.Reset()
                    Me.MaskManager.SetItems(aValue)
                    SetTextWithoutValue(Me.MaskManager.Text)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Mask item under the caret, looked up in the manager by SelectionStart.
        ''' </summary>
        Private ReadOnly Property SelectedMaskChar() As MaskedChar
            Get
                Return Me.MaskManager(Me.SelectionStart)
            End Get
        End Property

        ''' <summary>
        ''' Any exception while reading MaskData counts as no mask, so the control falls back to
        ''' plain text behaviour.
        ''' </summary>
        Protected Overridable ReadOnly Property IsEmptyMask() As Boolean
            Get
                Try
                    Return Me.MaskData.MaskType = MaskType.None
                Catch
                    Return True
                End Try
            End Get
        End Property

        ''' <summary>
        ''' The AfterChange handler is attached once, when the manager is first created; the
        ''' MaskData setter re-attaches it when the data object is replaced.
        ''' </summary>
        Private ReadOnly Property MaskManager() As MaskCharsManager
            Get
                If maskManagerField Is Nothing Then
                    maskManagerField = New MaskCharsManager()
                    AddHandler maskManagerField.MaskData.AfterChange, New ChangeEventHandler(AddressOf maskData_AfterChange)
                End If
                Return maskManagerField
            End Get

        End Property
#End Region

#Region "Events"

        ''' <summary>
        ''' Key object for this event's entry in the control's Events list.
        ''' </summary>
        Private Shared ReadOnly EditValueChangedEvent As Object = New Object()

        Public Custom Event EditValueChanged As EventHandler
            AddHandler(ByVal value As EventHandler)
                Events.AddHandler(EditValueChangedEvent, value)
            End AddHandler
            RemoveHandler(ByVal value As EventHandler)
                Events.RemoveHandler(EditValueChangedEvent, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
                Dim handler As EventHandler = CType(Events(EditValueChangedEvent), EventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event
        ''' <summary>
        ''' Raised only through the Events list and skipped entirely while events are locked.
        ''' </summary>
        Private Sub DoEditValueChanged()
            If Me.IsEventsLocked Then
                Return
            End If
            Dim handler As EventHandler = CType(Events(EditValueChangedEvent), EventHandler)
            If handler IsNot Nothing Then
                handler(Me, New EventArgs())
            End If
        End Sub


        Private Shared ReadOnly EditValueChangingEvent As Object = New Object()

        Public Custom Event EditValueChanging As ChangingEventHandler
            AddHandler(ByVal value As ChangingEventHandler)
                Events.AddHandler(EditValueChangingEvent, value)
            End AddHandler
            RemoveHandler(ByVal value As ChangingEventHandler)
                Events.RemoveHandler(EditValueChangingEvent, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ChangingEventArgs)
                Dim handler As ChangingEventHandler = CType(Events(EditValueChangingEvent), ChangingEventHandler)
                If handler IsNot Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event
        ''' <summary>
        ''' Handlers receive the current EditValue and the proposed text and may set Cancel. When
        ''' events are locked or nothing is attached, the args are still built and their Cancel flag
        ''' is returned unchanged; a True result makes SetEditValue restore the old value.
        ''' </summary>
        Private Function DoEditValueChanging(ByVal newText As String) As Boolean
            Dim e As ChangingEventArgs = New ChangingEventArgs(Me.EditValue, newText)
            Dim handler As ChangingEventHandler = CType(Events(EditValueChangingEvent), ChangingEventHandler)
            If Not Me.IsEventsLocked AndAlso (handler IsNot Nothing) Then
                handler(Me, e)
            End If
            Return e.Cancel
        End Function

#End Region

        Public Sub New()
            InitializeComponent()
        End Sub

        Private Sub InitializeComponent()
            AutoSize = False
            TabIndex = 0
            BorderStyle = BorderStyle.None
        End Sub

#Region "Methods"

        ''' <summary>
        ''' Nestable; every LockEvents needs a matching UnlockEvents before events flow again.
        ''' </summary>
        Public Overridable Sub LockEvents()
            lockEventsCount += 1
        End Sub

        Public Overridable Sub UnlockEvents()
            lockEventsCount -= 1
        End Sub

        Public Overridable ReadOnly Property IsEventsLocked() As Boolean
            Get
                Return Not lockEventsCount = 0
            End Get
        End Property

        Public Sub Reset()
            ' Skipped only before the handle exists and when the caret is already at 0; otherwise
            ' the caret goes to the start through the overloaded setter and the selection is
            ' cleared.
            If Not IsHandleCreated AndAlso Me.SelectionStart < 1 Then
                Return
            End If
            SelectionStart = 0
            SelectionLength = 0
        End Sub

        ''' <summary>
        ''' Hook for derived classes, consulted only without a mask by IsInputKey; returning True
        ''' makes the key count as input.
        ''' </summary>
        Public Overridable Function IsNeededKey(ByVal keyData As Keys) As Boolean
            Return False
        End Function
        ''' <summary>
        ''' Empty on purpose, so form scaling leaves the control's size and position unchanged.
        ''' </summary>
        Protected Overrides Sub ScaleCore(ByVal dx As Single, ByVal dy As Single)
            ' do nothing
        End Sub

        ''' <summary>
        ''' Calls the base OnKeyPress directly, so KeyPress handlers run; HandleInputChar relies on
        ''' this to let a handler set Handled and veto a masked character.
        ''' </summary>
        Public Sub RaiseKeyPress(ByVal args As KeyPressEventArgs)
            MyBase.OnKeyPress(args)
        End Sub

        Public Sub RaiseMouseDown(ByVal e As MouseEventArgs)
            OnMouseDown(e)
        End Sub

        ''' <summary>
        ''' Goes to MyValidating rather than OnValidating, so the mask check runs when validation is
        ''' forwarded from outside.
        ''' </summary>
        Public Sub RaiseValidating(ByVal e As System.ComponentModel.CancelEventArgs)
            MyValidating(e)
        End Sub

        Public Sub RaiseValidated(ByVal e As EventArgs)
            OnValidated(e)
        End Sub

        ''' <summary>
        ''' Without a mask, inserts the character in place of the selection. For Text "abc",
        ''' SelectionStart 1 and SelectionLength 1, typing 'x' gives "a" + "x" + "c" = "axc" with
        ''' the caret at 2. With a mask, the character goes through the same path as typed input.
        ''' </summary>
        Public Sub RaiseInputChar(ByVal charCode As Char)
            If IsEmptyMask Then
                Dim selStart As Integer = Me.SelectionStart
                Me.Text = [String].Concat(Me.Text.Substring(0, selStart), charCode, Me.Text.Substring(selStart + Me.SelectionLength))
                Me.SelectionStart = selStart + 1
            Else
                HandleInputChar(charCode)
            End If
        End Sub

        Public Sub Assign(ByVal data As MaskData)
            ' Assigns a clone obtained through ICloneable and goes through the MaskData setter, so
            ' the handlers are rewired and the text is re-rendered.
            Me.MaskData = DirectCast(CType(data, ICloneable).Clone(), MaskData)
        End Sub


        Friend Overloads Sub ResetText(ByVal text As String)
            ResetTextCore(text)
        End Sub
        ''' <summary>
        ''' Restores text together with the selection saved in OnKeyDown, clamped to the new length.
        ''' With a saved start of 7, a saved length of 3 and new text of length 5, the start becomes
        ''' 5 and the length becomes min(3, 0) = 0. currentTextLength is already updated, because
        ''' assigning Text runs OnTextChanged first.
        ''' </summary>
        Protected Sub ResetTextCore(ByVal text As String)
            Me.SuspendLayout()
            Me.Text = text
            Me.SelectionStart = Math.Min(oldSelectionStart, currentTextLength)
            Me.SelectionLength = Math.Min(oldSelectionLength, currentTextLength - Me.SelectionStart)
            Me.ResumeLayout()
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            ' Captured before base processing so a vetoed edit can return the caret to where the
            ' keystroke began.
            oldSelectionStart = Me.SelectionStart
            oldSelectionLength = Me.SelectionLength
            MyBase.OnKeyDown(e)
        End Sub

#End Region   ' Methods        

#Region "EditValue"
        Private Sub SetEditValue(ByVal value As String)
            ' Ignored during display-only updates or when the value is unchanged. When a handler
            ' cancels, ResetText restores the committed text; this happens inside OnTextChanged,
            ' where textChanging is set, so the nested text change only refreshes
            ' currentTextLength.
            If enableValueChanging AndAlso editValueText <> value Then
                If Not DoEditValueChanging(value) Then
                    editValueText = value
                    DoEditValueChanged()
                Else
                    ResetText(editValueText)
                End If
            End If
        End Sub

        ''' <summary>
        ''' EditMask, Blank and MaskType changes redraw the text, an EditMask change also sends the
        ''' caret to the first editable position, and a MaskType change re-enforces casing and
        ''' length. Reassigning EditValue at the end re-parses the committed value against the
        ''' changed mask without raising value events.
        ''' </summary>
        Private Sub maskData_AfterChange(ByVal sender As Object, ByVal e As ChangeEventArgs)
            If e.NameEquals(New String() {"EditMask", "Blank", "MaskType"}) Then
                ResetTextView()
            End If
            If e.NameEquals("EditMask") Then
                ResetSelection()
            End If
            If e.NameEquals("MaskType") Then
                ValidateProperties()
            End If
            EditValue = editValueText
        End Sub

        ''' <summary>
        ''' With a mask, the base TextBox's casing and length limit (0 meaning none) are neutralised
        ''' so they cannot interfere with mask directives and item counts.
        ''' </summary>
        Private Sub ValidateProperties()
            If Not IsEmptyMask Then
                MyBase.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
                MyBase.MaxLength = 0
            End If
        End Sub

        Private Function GetClipboardText() As String
            Dim iData As IDataObject = Clipboard.GetDataObject()
            ' Returns an empty string when the clipboard holds no text format.
            If (Not iData.GetDataPresent(DataFormats.Text)) Then
                Return String.Empty
            End If
            Return CType(iData.GetData(DataFormats.Text), String)
        End Function

        ''' <summary>
        ''' Pastes into the manager starting at the caret. RefreshText then sets Text through
        ''' SetText, so the paste goes through the normal value-change events and can be vetoed.
        ''' </summary>
        Private Sub GetFromClipboard()
            If Not Me.ReadOnly Then
                Dim clipText As String = GetClipboardText()
                Me.MaskManager.SetItems(clipText, Me.SelectionStart)
                RefreshText()
            End If
        End Sub

        Private Sub ClearSelection()
            ClearChars(Me.SelectionStart, Me.SelectionLength)
        End Sub

        Private Sub ClearExceptSelectedChar()
            ' Keeps the first selected position for the typed character to overwrite and clears
            ' the rest. SelectionStart 2 with SelectionLength 4 clears 3 positions starting at
            ' index 3.
            If (Me.SelectionLength > 1) Then
                ClearChars(Me.SelectionStart + 1, Me.SelectionLength - 1)
            End If
        End Sub

        Private Sub ClearChars(ByVal index As Integer, ByVal count As Integer)
            ' Clearing writes an empty string into the range through the manager's SetItemsValue.
            Me.MaskManager.SetItemsValue(String.Empty, index, count)
        End Sub

        Private Sub MoveToClipboard()
            ' With nothing selected, nothing happens and the clipboard is left as it was.
            ' Otherwise the selection is copied even when read-only, but it is cleared from the
            ' mask only when editing is allowed.
            If (Not Me.SelectedText.Length > 0) Then
                Return
            End If
            Clipboard.SetDataObject(Me.SelectedText, True)
            If Me.ReadOnly Then
                Return
            End If
            ClearSelection()
            RefreshText()
        End Sub

#End Region

#Region "Set Text"

        ''' <summary>
        ''' Unlike RefreshTextWithoutValue, this raises the value-change events, so it is used after
        ''' user edits.
        ''' </summary>
        Private Sub RefreshText()
            If Not IsEmptyMask Then
                SetText(MaskManager.Text)
            End If
        End Sub

        Private Sub RefreshTextWithoutValue()
            If Not IsEmptyMask Then
                SetTextWithoutValue(MaskManager.Text)
            End If
        End Sub

        Private Sub ResetTextView()
            ' First shows the manager's rendering, then puts the raw text back so OnTextChanged
            ' re-parses it against the possibly changed mask. prevText is cleared so Escape cannot
            ' restore text saved under the earlier mask.
            Dim tmp As String = Me.Text
            RefreshTextWithoutValue()
            SetTextWithoutValue(tmp)
            prevText = Nothing
        End Sub

        Private Sub SetTextWithoutValue(ByVal s As String)
            ' If an outer caller already disabled value changes, the flag is left False so that
            ' caller restores it.
            If Not enableValueChanging Then
                SetText(s)
                Return
            End If
            enableValueChanging = False
            SetText(s)
            enableValueChanging = True
        End Sub

        Private Sub SetText(ByVal s As String)
            ' Assigning Text moves the caret, so the index is saved and reapplied through the
            ' overloaded setter, which also re-selects one position when a mask is active and
            ' drops indexes past the end.
            Dim sel As Integer = SelectionStart
            Text = s
            SelectionStart = sel
        End Sub

#End Region

#Region "Navigation"

        Private Function SetMaskedValue(ByVal maskChar As MaskedChar, ByVal s As String) As Boolean
            ' A Nothing item (caret past the last position) or a rejected value returns False,
            ' which makes HandleInputChar beep.
            If Not maskChar Is Nothing AndAlso maskChar.SetValue(s) Then
                RefreshText()
                Return True
            End If
            Return False
        End Function

        Private Sub SetSelectionLength()
            ' Turns the caret into a one-character selection unless it sits after the last
            ' character.
            If (Me.SelectionStart < currentTextLength) Then SelectionLength = 1
        End Sub

        Private Sub SetSelectionStart()
            ' Pulls the caret back onto the last position after the end is reached, so it keeps a
            ' selected character. With length 5 and the caret at 5, it moves to 4.
            If (Me.SelectionStart >= currentTextLength) Then
                Me.SelectionStart = Math.Max(0, currentTextLength - 1)
            End If
        End Sub

#End Region   ' Navigation

#Region "Navigation Inner"

        Private Sub InnerToLeft()
            ' At the start, only the selection is dropped. Otherwise the caret steps left and
            ' recurses past literals; with mask "(999)" and the caret at 1, it lands on the
            ' literal "(" at 0, recurses, and ends at 0 with no selection.
            If (Me.SelectionStart <= 0) Then
                Me.SelectionLength = 0
                Return
            End If
            Me.SelectionStart = Me.SelectionStart - 1
            If TypeOf Me.SelectedMaskChar Is LiteralChar Then
                Me.InnerToLeft()
            End If
        End Sub

        Public Sub MoveToLeft()
            InnerToLeft()
        End Sub

        Public Sub MoveToRight()
            ' Steps right and recurses past literals, stopping at the end of the text. With
            ' "99-99" and the caret at 1, it moves to 2, which is "-", and then on to 3.
            If Me.SelectionStart >= currentTextLength Then
                Return
            End If
            SelectionStart += 1
            If TypeOf SelectedMaskChar Is LiteralChar Then
                MoveToRight()
            End If
        End Sub

        Private Sub ResetSelection()
            ' Places the caret on the first position and, if that is a literal, on the first
            ' editable one after it.
            SelectionStart = 0
            If TypeOf SelectedMaskChar Is LiteralChar Then
                MoveToRight()
            End If
        End Sub

#End Region  ' Navigation Inner

#Region "Handle Keys"

        Protected Function HandleControlKey(ByVal keyData As Keys) As Boolean
            Dim result As Boolean = False
            ' The Control bit is stripped and the remaining value must match exactly, so
            ' Ctrl+Shift+X still carries Shift and does not match. Only cut (X) and paste (V) are
            ' handled here; other Ctrl keys fall through.
            If (CInt(keyData) And CInt(Keys.Control)) = CInt(Keys.Control) Then
                keyData = CType((CInt(keyData) And Not CInt(Keys.Control)), Keys)
            Else
                Return result
            End If
            Select Case keyData   ' Ctrl
                Case Keys.X : MoveToClipboard() : result = True ' Ctrl-X
                Case Keys.V : GetFromClipboard() : result = True ' Ctrl-V
            End Select
            Return result
        End Function

        Protected Function HandleShiftKey(ByVal keyData As Keys) As Boolean
            Dim result As Boolean = False
            ' Same stripping for Shift: Shift+Delete cuts and Shift+Insert pastes.
            If (CInt(keyData) And CInt(Keys.Shift)) = CInt(Keys.Shift) Then
                keyData = CType((CInt(keyData) And Not CInt(Keys.Shift)), Keys)
            Else
                Return result
            End If
            Select Case keyData   ' Shift
                Case Keys.Delete : MoveToClipboard() : result = True ' Shift-Delete
                Case Keys.Insert : GetFromClipboard() : result = True ' Shift-Ins
            End Select
            Return result
        End Function

        Protected Function HandleInputKey(ByVal keyData As Keys) As Boolean
            ' Runs only with a mask. keyData includes modifiers, so Shift+Left matches none of the
            ' plain cases and falls through to the Shift and Control handlers. The result is
            ' stored in keyHandled for ProcessDialogKey.
            keyHandled = False
            If IsEmptyMask Then
                Return False
            End If
            Select Case keyData
                Case Keys.Back, Keys.Delete
                    If Not Me.ReadOnly Then
                        ' Clears the current selection, normally the single masked position, and
                        ' redisplays; Backspace then also steps left past literals. In read-only
                        ' mode the key is swallowed without changing anything.
                        ClearSelection()
                        RefreshText()
                        If keyData = Keys.Back Then
                            MoveToLeft()
                        End If
                    End If
                    keyHandled = True
                Case Keys.Escape
                    ResetPrevText()
                    keyHandled = True
                Case Keys.Left
                    MoveToLeft()
                    keyHandled = True
                Case Keys.Right
                    MoveToRight()
                    keyHandled = True
            End Select
            If Not keyHandled Then
                keyHandled = HandleShiftKey(keyData)
            End If
            If Not keyHandled Then
                keyHandled = HandleControlKey(keyData)
            End If
            Return keyHandled
        End Function

#End Region

#Region "Handle Char"

        Private Sub ResetPrevText()
            ' Does nothing until a successful validation has saved a text.
            If prevText IsNot Nothing Then
                SetTextWithoutValue(prevText)
            End If
        End Sub

        ''' <summary>
        ''' Raised only without a mask, so an owner can veto plain-text characters.
        ''' </summary>
        Public Event CheckInputChar As CheckInputCharEventHandler

        ' parent TextEdit
        Protected Function ParentCheckInputChar(ByVal charCode As Char, ByVal selectionStart As Integer, _
            ByVal selectionLength As Integer, ByVal text As String) As Boolean
            If CheckInputCharEvent Is Nothing Then
                Return False
            End If
            ' Control characters are never offered to handlers and are always allowed; otherwise
            ' the handler's Cancel decides whether the character is consumed.
            If Not (Char.IsControl(charCode) OrElse (charCode = ControlChars.Back)) Then
                Dim args As CheckInputCharEventArgs = New CheckInputCharEventArgs(charCode, selectionStart, selectionLength, text)
                RaiseEvent CheckInputChar(args)
                Return args.Cancel
            End If
            Return False
        End Function
        Protected Function HandleInputChar(ByVal charCode As Char) As Boolean
            ' Read-only boxes consume nothing, so the base control handles the character and
            ' rejects the edit itself.
            charHandled = False
            If Me.ReadOnly Then
                Return charHandled
            End If
            If IsEmptyMask Then
                charHandled = ParentCheckInputChar(charCode, Me.SelectionStart, Me.SelectionLength, Me.Text)
                Return charHandled
            End If
            Dim _charCode As String = Convert.ToString(charCode)
            ' Only characters outside the pattern's low control range are processed by the mask;
            ' others leave charHandled False and go to the base control.
            If Regex.IsMatch(_charCode, "[^\0-\20]") Then
                charHandled = True
                Dim e As KeyPressEventArgs = New KeyPressEventArgs(charCode)
                ' KeyPress handlers see the character first; if one sets Handled, the character is
                ' dropped but still counts as handled, so the base TextBox does not insert it.
                RaiseKeyPress(e)
                If e.Handled Then
                    Return charHandled
                End If
                ClearExceptSelectedChar()
                ' When the caret sits on a literal, the character is applied to the next editable
                ' position instead.
                If TypeOf SelectedMaskChar Is LiteralChar Then
                    MoveToRight()
                End If
                ' Typing the separator that follows an empty editable position jumps past it. In
                ' "99/99" with an empty position 1 under the caret, typing "/" finds the literal
                ' "/" at 2 and moves the caret to 3.
                If TypeOf SelectedMaskChar Is ManagedChar AndAlso _
                    SelectedMaskChar.IsEmpty AndAlso TypeOf MaskManager(SelectedMaskChar.Index + 1) Is LiteralChar AndAlso _
                MaskManager(SelectedMaskChar.Index + 1).EditValue = _charCode Then
                    MoveToRight()
                    Return charHandled
                End If
                ' An accepted character advances the caret past literals and keeps it on the last
                ' position at the end; a rejected one leaves the caret where it is.
                If SetMaskedValue(SelectedMaskChar, _charCode) Then
                    MoveToRight()
                    SetSelectionStart()
                Else
                    If Me.MaskData.BeepOnError Then
                        MessageBeep(-1)
                    End If
                End If
            End If
            Return charHandled
        End Function

        Protected Overrides Function IsInputChar(ByVal charCode As Char) As Boolean
            ' Returning False for a handled character keeps the TextBox from inserting it;
            ' ProcessDialogChar then consumes the message.
            If HandleInputChar(charCode) Then
                Return False
            End If
            Return MyBase.IsInputChar(charCode)
        End Function
#End Region

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            ' Keys already acted on are reported as non-input so they reach ProcessDialogKey,
            ' which consumes them.
            If HandleInputKey(keyData) Then
                Return False
            End If
            If IsEmptyMask AndAlso IsNeededKey(keyData) Then
                Return True
            End If
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
            ' Since the key message is consumed here, KeyDown is raised by calling the base
            ' OnKeyDown directly; this bypasses the override and leaves the saved selection
            ' untouched.
            If keyHandled Then
                MyBase.OnKeyDown(New KeyEventArgs(keyData))
                Return True
            End If
            Return MyBase.ProcessDialogKey(keyData)
        End Function

        Protected Overrides Function ProcessDialogChar(ByVal charCode As Char) As Boolean
            ' Raises KeyPress with Handled already True so listeners see the character, but it is
            ' not inserted.
            If charHandled Then
                Dim e As KeyPressEventArgs = New KeyPressEventArgs(charCode)
                e.Handled = True
                MyBase.OnKeyPress(e)
                Return True
            End If
            Return MyBase.ProcessDialogChar(charCode)
        End Function

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            ' Updated before the guard, so nested text changes still keep the navigation bounds
            ' correct.
            currentTextLength = Text.Length
            If textChanging Then
                Return
            End If
            textChanging = True
            Try
                ' The base TextChanged event is suppressed while events are locked; the value
                ' logic still runs.
                If Not Me.IsEventsLocked Then
                    MyBase.OnTextChanged(e)
                End If
                If IsEmptyMask Then
                    SetEditValue(Text)
                Else
                    ' The raw text is parsed into the manager, the normalised rendering is shown
                    ' without touching the value, and the value becomes SaveLiteralText, passing
                    ' through the cancellable change events.
                    Me.MaskManager.SetItems(Me.Text, True)
                    SetTextWithoutValue(Me.MaskManager.Text)
                    SetEditValue(Me.MaskManager.SaveLiteralText)
                End If
            Finally
                textChanging = False
            End Try
        End Sub

#Region "Raise events"

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            ' Redisplays the manager's text and selects the position under the caret, skipping a
            ' literal.
            If Not IsEmptyMask Then
                SetTextWithoutValue(Me.MaskManager.Text)
                SetSelectionLength()
                If TypeOf Me.SelectedMaskChar Is LiteralChar Then
                    Me.MoveToRight()
                End If
            End If
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            ' LostFocus is not raised while ContainsFocus still reports focus inside the control.
            If ContainsFocus Then
                Return
            End If
            MyBase.OnLostFocus(e)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            ' Only a left click with a mask turns the click position into a one-character
            ' selection, skipping a literal.
            If (IsEmptyMask) OrElse e.Button <> Windows.Forms.MouseButtons.Left Then
                Return
            End If
            SetSelectionLength()
            If TypeOf Me.SelectedMaskChar Is LiteralChar Then
                Me.MoveToRight()
            End If
        End Sub

#End Region

        Protected Overrides Sub OnValidated(ByVal e As EventArgs)
            If Not IsEmptyMask Then
                ' Replaces the display with GetSmartText(True); textChanging keeps OnTextChanged
                ' from parsing it again or changing EditValue.
                textChanging = True
                Try
                    Text = Me.MaskManager.GetSmartText(True)
                Finally
                    textChanging = False
                End Try
            End If
            MyBase.OnValidated(e)
        End Sub
        Protected Sub MyValidating(ByVal e As System.ComponentModel.CancelEventArgs)
            ' The base Validating event is raised only in this branch, when there is no mask or
            ' blanks are ignored.
            If IsEmptyMask OrElse MaskData.IgnoreMaskBlank Then
                MyBase.OnValidating(e)
                Return
            End If
            ' A non-negative index means the text fails the mask, and the caret is sent there when
            ' validation ends up cancelled. A negative index means it passes, and the text is
            ' saved for later restores.
            Dim index As Integer = Me.MaskManager.GetMatchedIndex()
            If index >= 0 Then
                ' The user is asked only when the prompt is enabled and nothing has cancelled yet;
                ' otherwise validation is cancelled outright.
                If ShowValidatingForm AndAlso Not e.Cancel Then
                    OnValidateErrorOccured(e)
                Else
                    e.Cancel = True
                End If
                If e.Cancel Then
                    SelectionStart = index
                End If
            Else
                prevText = Text
            End If
        End Sub
        Protected Overridable Sub OnValidateErrorOccured(ByVal e As System.ComponentModel.CancelEventArgs)
            ' Uses the form's text as the caption, or an empty one without a form. Yes keeps the
            ' user editing, No accepts the current text, and Cancel restores the last validated
            ' text and lets validation continue.
            Dim parentForm As Form = FindForm()
            Dim caption As String = If((parentForm Is Nothing), [String].Empty, parentForm.Text)
            Dim pattern As String = Localizer.Active.GetLocalizedString(StringId.MaskBoxValidateError)
            Dim res As DialogResult = MessageBox.Show(parentForm, pattern, caption, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Hand)
            If res = System.Windows.Forms.DialogResult.Yes Then
                e.Cancel = True
            ElseIf res = Windows.Forms.DialogResult.Cancel Then
                ResetPrevText()
            End If
        End Sub

        Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
            MyBase.OnParentChanged(e)
            If IsEmptyMask Then
                Return
            End If
            ' Reapplies the one-character selection once the control is placed in a new parent.
            SetSelectionLength()
        End Sub

    End Class

#End Region  ' MaskBox

#Region "Mask Chars"
    ''' <summary>
    ''' One mask position: fMask holds its pattern or literal text, fValue its typed content, and
    ''' fOwner the manager that lists it.
    ''' </summary>
    Public MustInherit Class MaskedChar
        Implements System.ICloneable

        Public MustOverride ReadOnly Property EditValue() As String
        Public MustOverride Function IsMatch(ByVal s As String) As Boolean
        Public MustOverride Function SetValue(ByVal s As String) As Boolean
        Protected fOwner As MaskCharsManager

        Public MustOverride Function Clone() As Object Implements System.ICloneable.Clone

        Public ReadOnly Property Mask() As String
            Get
                Return Me.fMask
            End Get
        End Property
        Public ReadOnly Property Owner() As MaskCharsManager
            Get
                Return fOwner
            End Get
        End Property
        Public ReadOnly Property IsValueMatch() As Boolean
            Get
                Return IsMatch(fValue)
            End Get
        End Property
        Public ReadOnly Property IsEmpty() As Boolean
            Get
                Return (fValue.Length = 0)
            End Get
        End Property
        ''' <summary>
        ''' For MatchedChar, an empty value renders as Blank, so an empty position counts as blank,
        ''' and so does a typed character equal to Blank.
        ''' </summary>
        Public ReadOnly Property IsBlank() As Boolean
            Get
                Return (EditValue.Equals(fOwner.MaskData.Blank))
            End Get
        End Property
        ''' <summary>
        ''' Recomputed from the owner on every call, so it follows insertions and removals.
        ''' </summary>
        Public ReadOnly Property Index() As Integer
            Get
                Return fOwner.IndexOf(Me)
            End Get
        End Property

        Protected fValue As String = String.Empty
        Protected fMask As String = String.Empty

        Public Sub New(ByVal mask As String, ByVal owner As MaskCharsManager)
            Me.fOwner = owner
            Me.fMask = mask
        End Sub

        Public Function SetValue(ByVal ch As Char) As Boolean
            Return SetValue(Convert.ToString(ch))
        End Function

        ''' <summary>
        ''' Inserts only if absent and returns the owner's index either way.
        ''' </summary>
        Public Function InsertInList(ByVal index As Integer) As Integer
            If Not Owner.Contains(Me) Then
                Owner.Insert(index, Me)
            End If
            Return Owner.IndexOf(Me)
        End Function


    End Class

    ''' <summary>
    ''' Fixed mask text that accepts any input without changing, so typing over it is a no-op.
    ''' </summary>
    Public Class LiteralChar
        Inherits MaskedChar
        Public Overrides ReadOnly Property EditValue() As String
            Get
                Return fValue
            End Get
        End Property

        Public Sub New(ByVal mask As String, ByVal owner As MaskCharsManager)
            MyBase.New(mask, owner)
            ' Takes the first character after one optional backslash: "\(" gives "(" and "-" gives
            ' "-". An empty mask fails to match and leaves the value empty.
            Dim mc As Match = Regex.Match(mask, "\\?(?<char>.)")
            If mc.Success Then
                fValue = mc.Groups("char").Value
            End If
        End Sub

        Public Overrides Function SetValue(ByVal s As String) As Boolean
            Return True
        End Function

        Public Overrides Function IsMatch(ByVal s As String) As Boolean
            Return True
        End Function

        Public Overrides Function Clone() As Object
            ' Rebuilt from the mask, so the clone re-derives its character.
            Return New LiteralChar(fMask, fOwner)
        End Function
    End Class

    Public Class MatchedChar
        Inherits MaskedChar
        Public ReadOnly Property Directives() As MaskDirectives
            Get
                Return fDirectives
            End Get
        End Property

        Public Overrides ReadOnly Property EditValue() As String
            Get
                ' Empty positions display the mask's Blank string.
                Return If((fValue.Length > 0), fValue, fOwner.MaskData.Blank)
            End Get
        End Property

        Protected fDirectives As MaskDirectives = MaskDirectives.None

        Public Sub New(ByVal mask As String, ByVal directives As MaskDirectives, ByVal owner As MaskCharsManager)
            MyBase.New(mask, owner)
            Me.fDirectives = directives
        End Sub

        ''' <summary>
        ''' Copies mask, owner and directives but not the typed value, so the copy starts empty.
        ''' </summary>
        Public Sub New(ByVal matchChar As MatchedChar)
            MyBase.New(matchChar.Mask, matchChar.Owner)
            fDirectives = matchChar.Directives
        End Sub

        Public Function DirectiveValue(ByVal s As String) As String
            ' Bit 2 lowercases and bit 4 uppercases; if both are set, lowercase wins. With bit 4,
            ' "a" becomes "A" before matching.
            If (CInt(fDirectives) And 2) > 0 Then
                Return s.ToLower()
            End If
            Return If((CInt(fDirectives) And 4) > 0, s.ToUpper(), s)
        End Function

        Public Overrides Function SetValue(ByVal s As String) As Boolean
            Dim tmp As String = DirectiveValue(s)
            ' Casing is applied before the test. An empty string is always accepted, which clears
            ' the position. With pattern "[0-9]", "a" is rejected and the old value stays.
            If (IsMatch(tmp)) OrElse (tmp.Length = 0) Then
                Me.fValue = tmp
                Return True
            End If
            Return False
        End Function

        Public Overrides Function IsMatch(ByVal s As String) As Boolean
            ' Searches s for the pattern anywhere; for a single character this equals a whole
            ' match.
            Return Regex.IsMatch(s, fMask)
        End Function

        Public Overrides Function Clone() As Object
            Return New MatchedChar(Me)
        End Function
    End Class

    ''' <summary>
    ''' Editable position belonging to a CharsManager group that grows and shrinks as positions are
    ''' filled or cleared.
    ''' </summary>
    Public Class ManagedChar
        Inherits MatchedChar
        Private fManager As CharsManager
        Public ReadOnly Property Manager() As CharsManager
            Get
                Return fManager
            End Get
        End Property

        Public Property State() As ItemState
            Get
                Return Me.fState
            End Get
            Set(ByVal Value As ItemState)
                Me.fState = Value
            End Set
        End Property

        Protected fState As ItemState = ItemState.Unchanged

        Public Sub New(ByVal matchChar As MatchedChar, ByVal manager As CharsManager)
            MyBase.New(matchChar)
            Me.fManager = manager
        End Sub

        Public Sub New(ByVal mask As String, ByVal directives As MaskDirectives, ByVal owner As MaskCharsManager, _
            ByVal manager As CharsManager)
            MyBase.New(mask, directives, owner)
            Me.fManager = manager
        End Sub

        Public Overrides Function SetValue(ByVal s As String) As Boolean
            ' On success, the manager may remove this item if it was emptied and may append a new
            ' slot; on failure, it only rechecks whether a slot is needed.
            If MyBase.SetValue(s) Then
                If Not fManager Is Nothing Then
                    fManager.OnChangeValue(Me)
                End If
                Return True
            End If
            If Not fManager Is Nothing Then
                fManager.CheckState()
            End If
            Return False
        End Function

        Public Overrides Function Clone() As Object
            ' The clone shares the same manager and starts empty.
            Return New ManagedChar(Me, fManager)
        End Function

        Public Overrides Function IsMatch(ByVal s As String) As Boolean
            ' An empty string always matches, so cleared positions count as valid.
            Return Regex.IsMatch(s, fMask) OrElse (s.Length = 0)
        End Function

    End Class

    Public Class MaskCharCollection
        Inherits ArrayList
        ''' <summary>
        ''' Out-of-range indexes are tolerated: get returns Nothing and set is ignored.
        ''' </summary>
        Private Function IndexIsCorrected(ByVal index As Integer) As Boolean
            Return (index >= 0) AndAlso (index < Count)
        End Function

        Default Public Shadows Property Item(ByVal index As Integer) As MaskedChar
            Get
                If Not IndexIsCorrected(index) Then
                    Return Nothing
                End If
                Return CType(MyBase.Item(index), MaskedChar)
            End Get
            Set(ByVal Value As MaskedChar)
                If IndexIsCorrected(index) Then
                    MyBase.Item(index) = Value
                End If
            End Set
        End Property

        Public Overrides Function Add(ByVal value As Object) As Integer
            ' Nothing is never stored; Add returns -1 instead.
            If value Is Nothing Then
                Return -1
            End If
            Return MyBase.Add(value)
        End Function

        Public ReadOnly Property LastItem() As MaskedChar
            Get
                ' Returns Nothing for an empty collection, through the tolerant indexer.
                Return Me(Count - 1)
            End Get
        End Property

        Public Sub New()

        End Sub
    End Class

    ''' <summary>
    ''' Variable-length run of ManagedChars kept between minCount and maxCount items, keeping a
    ''' trailing blank slot while there is room. With the default constructor both limits are 0, so
    ''' the run never grows.
    ''' </summary>
    Public Class CharsManager
        Inherits MaskCharCollection
        Private minCount As Integer = 0
        Private maxCount As Integer = 0
        Public ReadOnly Property SmartText() As String
            Get
                Dim res As String = String.Empty
                ' Concatenates only non-blank items, so empty slots and characters equal to Blank
                ' are left out.
                For Each sc As MaskedChar In Me
                    If Not sc.IsBlank Then
                        res += sc.EditValue
                    End If
                Next
                Return res
            End Get

        End Property
        Private Function CanRemove(ByVal manChar As ManagedChar) As Boolean
            ' At least one item always stays, even when minCount is 0.
            Return (Me.Count > minCount) AndAlso (Me.Count > 1)
        End Function

        Private ReadOnly Property NeedAdd() As Boolean
            Get
                ' Adds below the minimum, or while under the maximum when the last item is filled.
                ' With min 1, max 3 and items "a","b", the count 2 is below 3 and "b" is not
                ' blank, so a third slot is added.
                Return (Me.Count < minCount) OrElse ((CanAdd()) AndAlso ((Me.LastItem Is Nothing) OrElse (Not Me.LastItem.IsBlank)))
            End Get
        End Property
        Private ReadOnly Property CanAdd() As Boolean
            Get
                Return (Me.Count < maxCount)
            End Get
        End Property

        Public Sub New()

        End Sub
        Public Sub New(ByVal minCount As Integer, ByVal maxCount As Integer)
            Me.minCount = minCount
            Me.maxCount = maxCount
        End Sub

        Public Sub OnChangeValue(ByVal manChar As ManagedChar)
            If manChar.IsEmpty AndAlso CanRemove(manChar) Then
                RemoveChar(manChar)
            End If
            CheckState()
        End Sub

        Public Sub CheckState()
            If NeedAdd Then
                AddChar()
            End If
        End Sub

        Private Sub RemoveChar(ByVal manChar As ManagedChar)
            Remove(manChar)
            ' Marked Deleted after removal so holders of the item can tell it left the group.
            manChar.State = ItemState.Deleted
        End Sub

        Private Sub AddChar()
            ' Needs an existing item to copy, so an empty group never grows.
            If Me.Count = 0 Then
                Return
            End If
            ' The new slot clones the last item (same pattern, directives and manager, empty
            ' value) and is inserted into the owner right after it before being added here and
            ' marked Added.
            Dim newChar As ManagedChar = CType(Item(Count - 1), ManagedChar)
            Dim clone As ManagedChar = CType(newChar.Clone(), ManagedChar)
            If clone.InsertInList(newChar.Index + 1) < 0 Then
                Return
            End If
            Me.Add(clone)
            clone.State = ItemState.Added
        End Sub

    End Class

#End Region  ' Mask Chars
End Namespace
