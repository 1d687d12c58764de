' Stand-in for the control vendor's TextEditorControlBase (Infragistics.Win.UltraWinEditors), which is not in the
' code base. The base of the text editor controls (UltraTextEditor, UltraComboEditor, the drop-down editors): it
' holds the control's text, its EditorWithText (the control editor, which the control's element shows and edits;
' a copy, the provided editor, serves other controls), the owner that tells the editor about the control, and
' the edit mode cycle: focus enters edit mode, typing changes the text and raises ValueChanged, leaving exits.
' Written from the callers in Infragistics.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinEditors

    Public MustInherit Class TextEditorControlBase
        Inherits EditorButtonControlBase
        Implements IProvidesEmbeddableEditor, ISupportInitialize

        Protected mainElement As ControlUIElementBase
        Friend dontEnterEditModeOnFocus As Boolean
        Friend bypassMouseHandlingValue As Boolean
        Protected Friend textValue As String = String.Empty
        Private _controlEditor As EditorWithText
        Private _providedEditor As EditorWithText
        Private _owner As EmbeddableEditorOwnerBase
        Private _alwaysInEditMode As Boolean
        Private _displayStyle As EmbeddableElementDisplayStyle = EmbeddableElementDisplayStyle.Standard
        Private _nullable As Boolean
        Private _nullText As String = String.Empty
        Private _modified As Boolean
        Private _readOnly As Boolean
        Private _maxLength As Integer = 32767
        Private _characterCasing As CharacterCasing = CharacterCasing.Normal
        Private _borderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
        Private _appearance As AppearanceBase

        Public Event ValueChanged As EventHandler
        Public Event BeforeEnterEditMode As CancelEventHandler
        Public Event AfterEnterEditMode As EventHandler
        Public Event BeforeExitEditMode As BeforeExitEditModeEventHandler
        Public Event AfterExitEditMode As EventHandler

        Protected Sub New()
            MyBase.New()
            Me.SetStyle(ControlStyles.Selectable, True)
        End Sub

#Region "Editors and owner"

        Protected MustOverride Function CreateEditorWithText() As EditorWithText
        Protected MustOverride Function CreateEditorWithText(ByVal owner As EmbeddableEditorOwnerBase) As EditorWithText
        Protected MustOverride Function CreateOwner() As EmbeddableEditorOwnerBase

        ''' <summary>The editor the control shows and edits itself.</summary>
        <Browsable(False)> _
        Protected Friend ReadOnly Property ControlEditor() As EditorWithText
            Get
                If Me._controlEditor Is Nothing Then
                    Me._controlEditor = Me.CreateEditorWithText()
                    AddHandler Me._controlEditor.ValueChanged, AddressOf Me.OnValueChanged
                    AddHandler Me._controlEditor.BeforeEnterEditMode, AddressOf Me.OnBeforeEnterEditMode
                    AddHandler Me._controlEditor.AfterEnterEditMode, AddressOf Me.OnAfterEnterEditMode
                    AddHandler Me._controlEditor.BeforeExitEditMode, AddressOf Me.OnBeforeExitEditMode
                    AddHandler Me._controlEditor.AfterExitEditMode, AddressOf Me.OnAfterExitEditMode
                    AddHandler Me._controlEditor.KeyDown, AddressOf Me.OnEditorKeyDown
                    AddHandler Me._controlEditor.KeyPress, AddressOf Me.OnEditorKeyPress
                    Me.OnEditorCreated(Me._controlEditor, True)
                End If
                Return Me._controlEditor
            End Get
        End Property

        ''' <summary>The copy of the editor that the control lends to other controls.</summary>
        <Browsable(False)> _
        Protected Friend ReadOnly Property ProvidedEditor() As EditorWithText
            Get
                If Me._providedEditor Is Nothing Then
                    Me._providedEditor = Me.CreateEditorWithText(Me.Owner)
                    Me.OnEditorCreated(Me._providedEditor, False)
                    Me.SynchronizeEditorProperties()
                End If
                Return Me._providedEditor
            End Get
        End Property

        <Browsable(False)> _
        Public Overridable ReadOnly Property Editor() As EmbeddableEditorBase Implements IProvidesEmbeddableEditor.Editor
            Get
                Return Me.ProvidedEditor
            End Get
        End Property

        <Browsable(False)> _
        Protected Friend ReadOnly Property Owner() As EmbeddableEditorOwnerBase
            Get
                If Me._owner Is Nothing Then Me._owner = Me.CreateOwner()
                Return Me._owner
            End Get
        End Property

        Protected Overrides ReadOnly Property InternalEditor() As EmbeddableEditorButtonBase
            Get
                Return Me.ControlEditor
            End Get
        End Property

        Protected Overrides ReadOnly Property HasInternalEditor() As Boolean
            Get
                Return Me._controlEditor IsNot Nothing
            End Get
        End Property

        Protected Overrides ReadOnly Property ExternalEditor() As EmbeddableEditorButtonBase
            Get
                Return Me.ProvidedEditor
            End Get
        End Property

        Protected Overrides ReadOnly Property HasExternalEditor() As Boolean
            Get
                Return Me._providedEditor IsNot Nothing
            End Get
        End Property

        Protected Overrides ReadOnly Property EditorOwner() As EmbeddableEditorOwnerBase
            Get
                Return Me.Owner
            End Get
        End Property

        ''' <summary>Copies the control's editor settings to the provided editor.</summary>
        Protected Friend Overridable Sub SynchronizeEditorProperties()
            If Me._providedEditor Is Nothing OrElse Me._controlEditor Is Nothing Then Return
            Me._providedEditor.AcceptsReturn = Me._controlEditor.AcceptsReturn
            Me._providedEditor.AcceptsTab = Me._controlEditor.AcceptsTab
        End Sub

        Friend Function GetControlUIElement() As ControlUIElementBase
            Return Me.ControlUIElement
        End Function

        Friend ReadOnly Property IsInEditMode() As Boolean
            Get
                Return Me._controlEditor IsNot Nothing AndAlso Me._controlEditor.IsInEditMode
            End Get
        End Property

#End Region

#Region "Text and value"

        ''' <summary>The text held by the control (outside edit mode, what it shows).</summary>
        Protected Friend Function GetText() As String
            Return Me.textValue
        End Function

        Protected Friend Sub SetText(ByVal text As String)
            Me.textValue = If(text, String.Empty)
        End Sub

        <Bindable(True)> _
        Public Overrides Property Text() As String
            Get
                If Me.IsInEditMode Then Return Me._controlEditor.CurrentEditText
                Return Me.textValue
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = String.Empty
                If Me.IsInEditMode Then
                    Me._controlEditor.SetText(value)
                    Return
                End If
                If String.Equals(value, Me.textValue) Then Return
                Me.textValue = value
                Me._modified = True
                If Me.mainElement IsNot Nothing Then Me.mainElement.DirtyChildElements()
                Me.FireValueChanged(EventArgs.Empty)
                MyBase.OnTextChanged(EventArgs.Empty)
                Me.NotifyPropChange(PropertyID.Text)
            End Set
        End Property

        ''' <summary>The control's value: its text (Nothing for empty text when nullable).</summary>
        <Bindable(True), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overridable Property Value() As Object
            Get
                Dim v As Object = Nothing
                If Me.InternalGetValue(v) Then Return v
                Dim text As String = Me.Text
                If Me._nullable AndAlso text.Length = 0 Then Return Nothing
                Return text
            End Get
            Set(ByVal value As Object)
                If Me.InternalSetValue(value) Then Return
                If value Is Nothing OrElse TypeOf value Is DBNull Then
                    Me.Text = String.Empty
                Else
                    Me.Text = Me.ControlEditor.DataValueToText(value, Me.Owner, Me)
                End If
            End Set
        End Property

        ''' <summary>A derived control's own value; False when it keeps none.</summary>
        Friend Overridable Function InternalGetValue(ByRef value As Object) As Boolean
            Return False
        End Function

        Friend Overridable Function InternalSetValue(ByVal value As Object) As Boolean
            Return False
        End Function

        Public Property Nullable() As Boolean
            Get
                Return Me._nullable
            End Get
            Set(ByVal value As Boolean)
                Me._nullable = value
                Me.NotifyPropChange(PropertyID.Nullable)
            End Set
        End Property

        Public Property NullText() As String
            Get
                Return Me._nullText
            End Get
            Set(ByVal value As String)
                Me._nullText = If(value, String.Empty)
                Me.NotifyPropChange(PropertyID.NullText)
                If Me.mainElement IsNot Nothing Then Me.mainElement.DirtyChildElements()
            End Set
        End Property

        <Browsable(False)> _
        Public Property Modified() As Boolean
            Get
                Return Me._modified
            End Get
            Set(ByVal value As Boolean)
                Me._modified = value
            End Set
        End Property

        Public Property [ReadOnly]() As Boolean
            Get
                Return Me._readOnly
            End Get
            Set(ByVal value As Boolean)
                Me._readOnly = value
            End Set
        End Property

        Public Property MaxLength() As Integer
            Get
                Return Me._maxLength
            End Get
            Set(ByVal value As Integer)
                Me._maxLength = value
            End Set
        End Property

        Public Property CharacterCasing() As CharacterCasing
            Get
                Return Me._characterCasing
            End Get
            Set(ByVal value As CharacterCasing)
                Me._characterCasing = value
            End Set
        End Property

        Public Property AlwaysInEditMode() As Boolean
            Get
                Return Me._alwaysInEditMode
            End Get
            Set(ByVal value As Boolean)
                If value = Me._alwaysInEditMode Then Return
                Me._alwaysInEditMode = value
                Me.NotifyPropChange(PropertyID.AlwaysInEditMode)
                If value AndAlso Me.IsHandleCreated Then Me.EnterEditModeInternal()
            End Set
        End Property

        Public Property DisplayStyle() As EmbeddableElementDisplayStyle
            Get
                Return Me._displayStyle
            End Get
            Set(ByVal value As EmbeddableElementDisplayStyle)
                Me._displayStyle = value
                If Me.mainElement IsNot Nothing Then Me.mainElement.DirtyChildElements()
            End Set
        End Property

        Public Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me._borderStyle
            End Get
            Set(ByVal value As UIElementBorderStyle)
                Me._borderStyle = value
                Me.NotifyPropChange(PropertyID.BorderStyle)
                If Me.mainElement IsNot Nothing Then Me.mainElement.DirtyChildElements()
            End Set
        End Property

        Public Property Appearance() As AppearanceBase
            Get
                If Me._appearance Is Nothing Then Me._appearance = New Infragistics.Win.Appearance()
                Return Me._appearance
            End Get
            Set(ByVal value As AppearanceBase)
                Me._appearance = value
                Me.NotifyPropChange(PropertyID.Appearance)
            End Set
        End Property

        <Browsable(False)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                Return Me._appearance IsNot Nothing
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property IsMultiline() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overridable Function GetAcceptsTab() As Boolean
            Return Me.ControlEditor.AcceptsTab
        End Function

#End Region

#Region "Appearance"

        ''' <summary>The control's appearance (colours, font) merged into appData.</summary>
        ''' <summary>True when the control's BackColor was set (else the editor shows the window colour).</summary>
        Private Function IsBackColorSet() As Boolean
            Dim prop As PropertyDescriptor = TypeDescriptor.GetProperties(Me)("BackColor")
            Return prop IsNot Nothing AndAlso prop.ShouldSerializeValue(Me)
        End Function

        Protected Friend Overridable Sub ResolveControlAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me._appearance IsNot Nothing Then Me._appearance.MergeData(appData, requestedProps)
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso appData.BackColor.IsEmpty Then
                appData.BackColor = If(Not Me.Enabled, SystemColors.Control, If(Me.IsBackColorSet(), Me.BackColor, SystemColors.Window))
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso appData.ForeColor.IsEmpty Then
                appData.ForeColor = If(Me.Enabled, Me.ForeColor, SystemColors.GrayText)
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If
        End Sub

        Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.ResolveControlAppearance(appData, requestedProps)
        End Sub

#End Region

#Region "Control settings the owners read"

        Friend isInGetValue As Boolean
        Private _showOverflowIndicator As Boolean
        Private _overflowIndicatorImage As Image
        Private _propertyChangedHandler As PropertyChangedEventHandler

        ''' <summary>The border the control's element draws (Default: inset).</summary>
        Friend ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
            Get
                If Me._borderStyle = UIElementBorderStyle.Default Then Return UIElementBorderStyle.Inset
                Return Me._borderStyle
            End Get
        End Property

        Public Property ShowOverflowIndicator() As Boolean
            Get
                Return Me._showOverflowIndicator
            End Get
            Set(ByVal value As Boolean)
                Me._showOverflowIndicator = value
            End Set
        End Property

        Public Property OverflowIndicatorImage() As Image
            Get
                Return Me._overflowIndicatorImage
            End Get
            Set(ByVal value As Image)
                Me._overflowIndicatorImage = value
            End Set
        End Property

        Friend ReadOnly Property IsDesignMode() As Boolean
            Get
                Return Me.DesignMode
            End Get
        End Property

        ''' <summary>The appearance of the text or, with isNullText, of the null text (the control's appearance either way).</summary>
        Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal isNullText As Boolean)
            Me.ResolveControlAppearance(appData, requestedProps)
        End Sub

        ''' <summary>The font settings the appearance left open come from the control's font.</summary>
        Protected Friend Sub ResolveRemainingFontSettings(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            requestedProps = requestedProps And Not AppearancePropFlags.FontData
        End Sub

        ''' <summary>With AutoSize the control is as high as its font (one line) needs; derived controls size their own way.</summary>
        Protected Friend Overridable Sub AutoSizeControl()
            If Me.IsMultiline Then Return
            Dim height As Integer = Me.Font.Height + 8
            If Me.Height <> height Then Me.Height = height
        End Sub

        ''' <summary>The handler through which the control follows its own property changes.</summary>
        Protected ReadOnly Property PropertyChangedHandler() As PropertyChangedEventHandler
            Get
                If Me._propertyChangedHandler Is Nothing Then Me._propertyChangedHandler = New PropertyChangedEventHandler(AddressOf Me.OnOwnPropertyChanged)
                Return Me._propertyChangedHandler
            End Get
        End Property

        Private Sub OnOwnPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
            If Me.mainElement IsNot Nothing Then Me.mainElement.DirtyChildElements()
        End Sub

        ''' <summary>True when the control sits on a user control.</summary>
        Friend Shared Function IsOnUserControl(ByVal control As Control) As Boolean
            Dim parent As Control = If(control Is Nothing, Nothing, control.Parent)
            While parent IsNot Nothing
                If TypeOf parent Is UserControl Then Return True
                parent = parent.Parent
            End While
            Return False
        End Function

#End Region

#Region "Edit mode"

        ''' <summary>Enters edit mode on the control's editor element. True when in edit mode.</summary>
        Friend Function EnterEditModeInternal() As Boolean
            If Me.IsInEditMode Then Return True
            If Not Me.Enabled OrElse Me.DesignMode Then Return False
            Dim element As UIElement = Me.ControlUIElement
            If element Is Nothing Then Return False
            element.VerifyChildElements(True)
            Dim editorElement As EmbeddableUIElementBase = TryCast(element.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
            If editorElement Is Nothing OrElse editorElement.Editor IsNot Me.ControlEditor Then Return False
            Return Me.ControlEditor.EnterEditMode(editorElement)
        End Function

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            If Me.dontEnterEditModeOnFocus Then Return
            If Me.EnterEditModeInternal() AndAlso Me.ControlEditor.CanFocus Then Me.ControlEditor.Focus()
        End Sub

        Protected Overrides Sub OnLeave(ByVal e As EventArgs)
            MyBase.OnLeave(e)
            If Me.IsInEditMode AndAlso Not Me._alwaysInEditMode Then Me.ControlEditor.ExitEditMode(True, True)
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            If Me._alwaysInEditMode Then Me.EnterEditModeInternal()
        End Sub

        ''' <summary>The editor's value changed (typing): the control's text follows it.</summary>
        Protected Overridable Sub OnValueChanged(ByVal sender As Object, ByVal args As EventArgs)
            Dim text As String = Me.ControlEditor.CurrentEditText
            If String.Equals(text, Me.textValue) Then Return
            Me.textValue = text
            Me._modified = True
            Me.FireValueChanged(args)
            MyBase.OnTextChanged(args)
        End Sub

        Protected Overridable Sub OnBeforeEnterEditMode(ByVal sender As Object, ByVal args As CancelEventArgs)
            RaiseEvent BeforeEnterEditMode(Me, args)
        End Sub

        Protected Overridable Sub OnAfterEnterEditMode(ByVal sender As Object, ByVal args As EventArgs)
            Me.FireAfterEnterEditMode(args)
        End Sub

        Protected Overridable Sub OnBeforeExitEditMode(ByVal sender As Object, ByVal args As BeforeExitEditModeEventArgs)
            Me.FireBeforeExitEditMode(args)
        End Sub

        Protected Overridable Sub OnAfterExitEditMode(ByVal sender As Object, ByVal args As EventArgs)
            RaiseEvent AfterExitEditMode(Me, args)
        End Sub

        ''' <summary>The editor's key is the control's KeyDown; Tab and Shift+Tab (the owner maps them, so the editor's text
        ''' box takes them) then end the edit and move the focus on.</summary>
        Protected Overridable Sub OnEditorKeyDown(ByVal sender As Object, ByVal args As KeyEventArgs)
            Me.OnKeyDown(args)
            If args.Handled OrElse (args.KeyData <> Keys.Tab AndAlso args.KeyData <> (Keys.Shift Or Keys.Tab)) Then Return
            args.Handled = True
            If Me.ControlEditor.IsInEditMode AndAlso Not Me.AlwaysInEditMode Then Me.ControlEditor.ExitEditMode(True, True)
            Me.SetFocusToNextControl(args.KeyData = Keys.Tab)
        End Sub

        Protected Overridable Sub OnEditorKeyPress(ByVal sender As Object, ByVal args As KeyPressEventArgs)
            Me.OnKeyPress(args)
        End Sub

        Protected Friend Sub FireValueChanged(ByVal e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
        End Sub

        Protected Friend Sub FireAfterEnterEditMode(ByVal e As EventArgs)
            RaiseEvent AfterEnterEditMode(Me, e)
        End Sub

        Protected Friend Sub FireBeforeExitEditMode(ByVal e As BeforeExitEditModeEventArgs)
            RaiseEvent BeforeExitEditMode(Me, e)
        End Sub

#End Region

#Region "Sub-objects and initialization"

        Private _subObjectPropChangeHandler As Infragistics.Shared.SubObjectPropChangeEventHandler
        Private _initializing As Boolean

        ''' <summary>Handler to hook on the SubObjectPropChanged event of the control's sub-objects.</summary>
        Protected ReadOnly Property SubObjectPropChangeHandler() As Infragistics.Shared.SubObjectPropChangeEventHandler
            Get
                If Me._subObjectPropChangeHandler Is Nothing Then
                    Me._subObjectPropChangeHandler = New Infragistics.Shared.SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
                End If
                Return Me._subObjectPropChangeHandler
            End Get
        End Property

        ''' <summary>A sub-object (appearance, value list) changed: the control redraws.</summary>
        Protected Overridable Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
            If Me.mainElement IsNot Nothing Then Me.mainElement.DirtyChildElements()
        End Sub

        Private Sub BeginInit() Implements ISupportInitialize.BeginInit
            Me._initializing = True
            Me.OnBeginInit()
        End Sub

        Private Sub EndInit() Implements ISupportInitialize.EndInit
            Me._initializing = False
            Me.OnEndInit()
        End Sub

        Protected Overridable Sub OnBeginInit()
        End Sub

        Protected Overridable Sub OnEndInit()
        End Sub

        Friend ReadOnly Property IsInitializing() As Boolean
            Get
                Return Me._initializing
            End Get
        End Property

#End Region

#Region "Keys and mouse"

        Friend Function InternalIsInputKey(ByVal keyData As Keys) As Boolean
            Return Me.IsInputKey(keyData)
        End Function

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            If Me.IsInEditMode AndAlso Me.ControlEditor.IsInputKey(keyData) Then Return True
            Return MyBase.IsInputKey(keyData)
        End Function

        Friend ReadOnly Property BypassMouseHandling() As Boolean
            Get
                Return Me.bypassMouseHandlingValue
            End Get
        End Property

        ''' <summary>Mouse downs on the editor element pass to the control's mouse events (nothing extra here).</summary>
        Friend Sub HookIntoEditorMouseEvents(ByVal element As EmbeddableUIElementBase)
        End Sub

        ''' <summary>The form the control sits on.</summary>
        Friend Shared Function GetParentForm(ByVal control As Control) As Form
            If control Is Nothing Then Return Nothing
            Return control.FindForm()
        End Function

#End Region

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Me._controlEditor IsNot Nothing Then
                    If Me._controlEditor.IsInEditMode Then Me._controlEditor.ExitEditMode(True, False)
                    Me._controlEditor.Dispose()
                End If
                If Me._providedEditor IsNot Nothing Then Me._providedEditor.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class


End Namespace
