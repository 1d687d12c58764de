' Implements a text box control that hosts an embeddable text editor inside its own UI element
' tree. The control class stores text-box options such as password character, multiline, word wrap
' and scroll bars. Most setters either push the new value into the live TextBox while the editor
' is in edit mode, or dirty the child elements so the display is rebuilt. The owner class answers
' the editor's questions (password character, wrapping, scroll bars, active look, key mapping) by
' reading those properties back from the control. The UI element places the embeddable editor
' element inside its borders and tracks hover state. The designer removes vertical sizing for
' auto-sized single-line instances.
Imports System
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.ComponentModel

Imports Infragistics.Win
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinEditors
    <ToolboxBitmap(GetType(UltraTextEditor)), _
    DefaultEvent("ValueChanged"), _
    Designer(GetType(UltraTextEditorDesigner), GetType(System.ComponentModel.Design.IDesigner)), _
    DefaultProperty("Text")> _
    Partial Public Class UltraTextEditor
        Inherits TextEditorControlBase
        Implements IProvidesEmbeddableEditor, Infragistics.Shared.IUltraLicensedComponent

#Region "Member Variables "

        ''' <summary>
        ''' Holds the result of license validation done in the constructor. It stays Nothing when
        ''' validation throws FileNotFoundException, and it is handed out unchanged through
        ''' IUltraLicensedComponent.License.
        ''' </summary>
        Private license As UltraLicense = Nothing
        ''' <summary>
        ''' Owner built in the constructor right after the main element. It receives Me, so it can
        ''' read PasswordChar, WordWrap, Scrollbars and the Accepts flags from this control.
        ''' </summary>
        Private embeddableOwner As EditorWithTextOwner = Nothing

        Private autoSizeValue As Boolean = True

        ''' <summary>
        ''' Backing field returned to the TextBox through EditorWithTextOwner.GetTextBoxScrollBars.
        ''' ResetScrollbars and ShouldSerializeScrollbars read and write this field directly rather
        ''' than going through the property.
        ''' </summary>
        Private scrollBarsValue As System.Windows.Forms.ScrollBars = System.Windows.Forms.ScrollBars.None

        Private multilineValue As Boolean = False

        ''' <summary>
        ''' NullChar means no masking. ShouldSerializePasswordChar compares against the same value,
        ''' so only a real masking character is written by the designer.
        ''' </summary>
        Private passwordCharValue As Char = ControlChars.NullChar

        Private wordWrapValue As Boolean = True

        Private transparentColor As Color = Color.Transparent

        ''' <summary>
        ''' Pair used by SynchronizeEditorProperties, which copies AcceptsReturn, AcceptsTab and
        ''' ScrollBars from the first editor to the second. While either field is Nothing, that
        ''' method returns without changing anything.
        ''' </summary>
        Private editor As EditorWithText = Nothing
        Private editorCopy As EditorWithText = Nothing

#End Region 'Member Variables

#Region "Constants "

        Private Const defaultBorderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
        Private Const defaultDisplayStyle As EmbeddableElementDisplayStyle = EmbeddableElementDisplayStyle.Standard

        Private Const defaultAcceptsTab As Boolean = False
        Private Const defaultAcceptsReturn As Boolean = False

        Private Const defaultAutoSize As Boolean = True
        Private Const defaultCharacterCasing As CharacterCasing = CharacterCasing.Normal
        Private Const defaultHideSelection As Boolean = True

        Private Const defaultMaxLength As Int32 = 32767
        Private Const defaultMultiline As Boolean = False
        Private Const defaultPasswordChar As Char = ControlChars.NullChar
        Private Const defaultReadOnly As Boolean = False
        Private Const defaultScrollbars As System.Windows.Forms.ScrollBars = System.Windows.Forms.ScrollBars.None
        Private Const defaultWordWrap As Boolean = True

        Private Const defaultAlwaysInEditMode As Boolean = False

        Private Const defaultNullable As Boolean = False

#End Region 'Constants

#Region "UIElement"

        ''' <summary>
        ''' Returns the main UIElement of the control.
        ''' </summary>
        <Browsable(False), _
        LocalizedCategory("LC_Misc"), _
        LocalizedDescription("LD_UltraTextEditor_P_UIElement")> _
        Public ReadOnly Property UIElement() As UltraTextEditorUIElement
            Get
                ' TryCast gives Nothing rather than throwing if the element is of another type,
                ' which is why callers such as DrawAsActive test the result before using it.
                Return TryCast(Me.ControlUIElement, UltraTextEditorUIElement)
            End Get
        End Property

#End Region 'UIElement

#Region "Constructor "

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Public Sub New()
            Try
                ' Only FileNotFoundException is swallowed, which leaves license as Nothing. Any
                ' other exception from Validate escapes the constructor. TryCast also yields
                ' Nothing when the returned license is not an UltraLicense.
                Me.license = TryCast(System.ComponentModel.LicenseManager.Validate(GetType(UltraTextEditor), Me), UltraLicense)
            Catch ex As System.IO.FileNotFoundException
            End Try

            ' create the main element and the owner
            '
            Me.mainElement = New UltraTextEditorUIElement(Me)
            ' The owner constructor captures control.ControlEditor at this moment. It therefore
            ' keeps whatever editor the base class has produced by the time this line runs.
            Me.embeddableOwner = New EditorWithTextOwner(Me)

        End Sub

#End Region 'Constructor

#Region "Base Class Overrides "

        ''' <summary>
        ''' Returns the control's main UIElement.
        ''' </summary>
        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                ' DirectCast throws if mainElement holds any other element type. The constructor
                ' assigns an UltraTextEditorUIElement, so this holds for every instance built
                ' through New.
                Return DirectCast(Me.mainElement, UltraTextEditorUIElement)
            End Get
        End Property

#End Region 'Base Class Overrides

#Region "Password Char"

        ''' <summary>
        ''' Gets or sets the character used to mask characters of a password in a single-line ultraTextEditor control.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraTextEditor_P_PasswordChar")> _
        Public Property PasswordChar() As Char
            Get
                Return Me.passwordCharValue
            End Get

            Set(ByVal value As Char)
                ' An equal value short-circuits, so assigning the current character raises no
                ' change notification and causes no redraw.
                If value <> Me.passwordCharValue Then
                    Me.passwordCharValue = value

                    Me.NotifyPropChange(PropertyID.PasswordChar)

                    ' Update the TextBox.
                    '
                    If Me.ControlEditor.IsInEditMode Then
                        ' While editing, the live TextBox starts masking at once, without waiting
                        ' for a repaint.
                        Me.ControlEditor.TextBox.PasswordChar = value
                    Else
                        ' Outside edit mode the embeddable element draws the text. Dirtying the
                        ' children makes it rebuild, and the rebuild reads the character through
                        ' EditorWithTextOwner.GetPasswordChar.
                        Me.UIElement.DirtyChildElements()

                    End If
                End If
            End Set
        End Property

#End Region 'Password Char

#Region "Multiline"

        ''' <summary>
        ''' Gets or sets a value indicating whether this is a multi-line editor.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraTextEditor_P_Multiline")> _
        Public Overloads Property Multiline() As Boolean
            Get
                Return Me.multilineValue
            End Get

            Set(ByVal value As Boolean)
                If value <> Me.multilineValue Then

                    Me.multilineValue = value

                    ' Returning to single-line with auto-size on resizes the control before
                    ' listeners are notified, so they already see the single-line size. Turning
                    ' Multiline on leaves the size unchanged.
                    If Not value AndAlso Me.autoSizeValue Then
                        Me.AutoSizeControl()
                    End If

                    Me.NotifyPropChange(PropertyID.Multiline)

                    ' Update the textbox.
                    '
                    If Me.ControlEditor.IsInEditMode Then
                        ' The TextBox is cast to TextBoxBase to reach Multiline, and the change
                        ' applies to the text being edited right away.
                        CType(Me.ControlEditor.TextBox, TextBoxBase).Multiline = value
                    Else
                        Me.UIElement.DirtyChildElements()

                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Exposes the public Multiline flag to the base class under its overridable name, so base
        ''' logic and this class read the same value.
        ''' </summary>
        Protected Friend Overrides ReadOnly Property IsMultiline() As Boolean
            Get
                Return Me.Multiline
            End Get
        End Property

#End Region 'Multiline

#Region "WordWrap"

        ''' <summary>
        ''' Gets or sets a value indicating whether words are wrapped on multiline lines.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraTextEditor_P_WordWrap")> _
        Public Property WordWrap() As Boolean
            Get
                Return Me.wordWrapValue
            End Get

            Set(ByVal value As Boolean)
                ' Unlike PasswordChar and Multiline, this setter does not call DirtyChildElements
                ' when not editing. ResetWordWrap adds that call itself after assigning.
                If value <> Me.wordWrapValue Then

                    Me.wordWrapValue = value

                    Me.NotifyPropChange(PropertyID.WordWrap)

                    ' Update the Textbox.
                    '
                    If Me.ControlEditor.IsInEditMode Then
                        CType(Me.ControlEditor.TextBox, TextBoxBase).WordWrap = value
                    End If
                End If
            End Set
        End Property

#End Region 'WordWrap

#Region "IProvidesEmbeddableEditor Members"

        ''' <summary>
        ''' Code that reaches the control through IProvidesEmbeddableEditor gets ProvidedEditor.
        ''' This is the same instance that AcceptsReturn and AcceptsTab also update when
        ''' HasExternalEditor is true.
        ''' </summary>
        Private ReadOnly Property IProvidesEmbeddableEditor_Editor() As EmbeddableEditorBase Implements IProvidesEmbeddableEditor.Editor
            Get
                Dim iee As IProvidesEmbeddableEditor = Me

                If iee IsNot Nothing Then
                    Return Me.ProvidedEditor
                End If

                Return Nothing
            End Get
        End Property

#End Region 'IProvidesEmbeddableEditor Members

#Region "GetExcludedKeysQuery"

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            ' Tab and Shift+Tab are always claimed as input keys, so the control receives them
            ' instead of form navigation. The owner's IsKeyMapped separately reports plain Tab as
            ' unmapped when AcceptsTab and Multiline are both on.
            If keyData = Keys.Tab OrElse keyData = (Keys.Shift Or Keys.Tab) Then
                Return True
            End If
            ' Every other key is delegated to the embedded editor's own input-key test.
            Return MyBase.ControlEditor.IsInputKey(keyData)
        End Function

        Protected Overloads Overrides Function IsInputChar(ByVal charCode As Char) As Boolean
            ' If alt and character pressed.
            If (Control.ModifierKeys And Keys.Alt) = Keys.Alt Then
                ' A character typed with Alt held is refused. WinForms then offers it to
                ' dialog-character processing, so mnemonics keep working. Every other character is
                ' accepted.
                Return False
            End If

            Return True
        End Function

#End Region  ' GetExcludedKeysQuery

#Region "Scroll To Caret"

        ''' <summary>
        ''' Scrolls the contents of the text box to display the current caret position.
        ''' </summary>
        Public Sub ScrollToCaret()
            ' Acts on the editor's TextBox directly, so scrolling happens in the text box used for
            ' editing.
            CType(Me.ControlEditor.TextBox, TextBoxBase).ScrollToCaret()
        End Sub

#End Region 'Scroll To Caret

        Friend Overrides Function GetAcceptsTab() As Boolean
            ' Supplies the base class with the current AcceptsTab, which is itself read from
            ' ControlEditor.
            Return AcceptsTab
        End Function

#Region "AcceptsReturn"

        ''' <summary>
        ''' Gets or sets a value indicating whether this control should accept the RETURN character. If true, pressing the ENTER key on the keyboard inserts a carriage-return.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraTextEditor_P_AcceptsReturn")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property AcceptsReturn() As Boolean
            Get
                ' There is no backing field here; the value lives on ControlEditor, so the control
                ' and its editor cannot disagree.
                Return Me.ControlEditor.AcceptsReturn
            End Get
            Set(ByVal value As Boolean)
                ' ControlEditor is updated first, then any external provided editor, so an
                ' embedded copy behaves like the control. Listeners are notified only after both
                ' editors hold the new value.
                If value <> Me.ControlEditor.AcceptsReturn Then
                    Me.ControlEditor.AcceptsReturn = value

                    ' set text box property
                    If Me.HasExternalEditor Then
                        Me.ProvidedEditor.AcceptsReturn = value
                    End If

                    Me.NotifyPropChange(PropertyID.AcceptsReturn)
                End If
            End Set
        End Property

#End Region 'AcceptsReturn

#Region "AcceptsTab"

        ''' <summary>
        ''' Gets or sets a value indicating whether pressing the TAB key should insert a tab character.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraTextEditor_P_AcceptsTab"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property AcceptsTab() As Boolean
            Get
                Return Me.ControlEditor.AcceptsTab
            End Get
            Set(ByVal value As Boolean)
                ' Same sequence as AcceptsReturn: the control editor first, then the external
                ' editor if one exists, and the notification last.
                If value <> Me.ControlEditor.AcceptsTab Then
                    Me.ControlEditor.AcceptsTab = value

                    ' set text box property
                    If Me.HasExternalEditor Then
                        Me.ProvidedEditor.AcceptsTab = value
                    End If

                    Me.NotifyPropChange(PropertyID.AcceptsTab)
                End If
            End Set
        End Property

#End Region 'AcceptsTab

#Region "Scrollbars"

        ''' <summary>
        ''' Gets or sets which scroll bars should appear in a multiline text box control
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraTextEditor_P_Scrollbars")> _
        Public Property Scrollbars() As System.Windows.Forms.ScrollBars
            Get
                Return Me.scrollBarsValue
            End Get

            Set(ByVal value As System.Windows.Forms.ScrollBars)
                ' Only the field changes before listeners are notified. Nothing is pushed to the
                ' TextBox or dirtied here; the owner passes the value on when asked through
                ' GetTextBoxScrollBars.
                If value <> Me.scrollBarsValue Then

                    Me.scrollBarsValue = value

                    Me.NotifyPropChange(PropertyID.Scrollbars)

                End If
            End Set
        End Property

#End Region 'Scrollbars

#Region "EditorWithTextUIElement"

        Friend ReadOnly Property EditorWithTextElement() As EditorWithTextUIElement
            Get
                ' Looked up on every access rather than cached, so it always follows whichever
                ' editor element PositionChildElements last added under the main element.
                Return TryCast(Me.mainElement.GetDescendant(GetType(EditorWithTextUIElement)), EditorWithTextUIElement)
            End Get
        End Property


#End Region 'EditorWithTextUIElement

#Region "Reset Methods"

        ''' <summary>
        ''' Resets the AcceptsTab property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAcceptsTab()
            ' Goes through the property setter, so ControlEditor, any provided editor and
            ' listeners are all updated together.
            Me.AcceptsTab = False
        End Sub

        ''' <summary>
        ''' Resets the AcceptsReturn property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAcceptsReturn()
            Me.AcceptsReturn = False
        End Sub

        ''' <summary>
        ''' Resets the Multiline property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMultiline()
            ' When not editing, the setter already dirties child elements. This extra call also
            ' covers the edit-mode path.
            Me.Multiline = False
            mainElement.DirtyChildElements()
        End Sub

        ''' <summary>
        ''' Resets the PasswordChar property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetPasswordChar()
            Me.PasswordChar = defaultPasswordChar
            mainElement.DirtyChildElements()
        End Sub

        ''' <summary>
        ''' Resets the Scrollbars property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetScrollbars()
            ' Writes the field directly, skipping the Scrollbars setter and its NotifyPropChange.
            ' Child elements are dirtied so the layout is rebuilt.
            Me.scrollBarsValue = defaultScrollbars
            mainElement.DirtyChildElements()
        End Sub

        ''' <summary>
        ''' Resets the WordWrap property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetWordWrap()
            ' The WordWrap setter only touches the live TextBox, so this DirtyChildElements call
            ' is what refreshes the display outside edit mode.
            Me.WordWrap = defaultWordWrap
            mainElement.DirtyChildElements()
        End Sub

#End Region 'Reset property methods

#Region "Should Serialize Methods."

        ''' <summary>
        ''' Follows the designer's ShouldSerialize naming pattern. For example, '*' is written to
        ''' generated code, while NullChar is left out.
        ''' </summary>
        Protected Function ShouldSerializePasswordChar() As Boolean
            Return (Me.PasswordChar <> defaultPasswordChar)
        End Function

        ''' <summary>
        ''' Compares the backing field, not the property, against ScrollBars.None.
        ''' </summary>
        Protected Function ShouldSerializeScrollbars() As Boolean
            Return (Me.scrollBarsValue <> defaultScrollbars)
        End Function

        ''' <summary>
        ''' True only when WordWrap is False, because the default is True.
        ''' </summary>
        Protected Function ShouldSerializeWordWrap() As Boolean
            Dim defaultValue As Boolean = defaultWordWrap

            Return (Me.WordWrap <> defaultValue)
        End Function

#End Region 'Should Serialize Methods.

#Region "Private Unshadowed Methods"

        Friend Sub SynchronizeEditorProperties()

            ' Both editor references must be present; otherwise there is nothing to copy between
            ' them.
            If Me.editor Is Nothing OrElse Me.editorCopy Is Nothing Then
                Exit Sub
            End If

            Me.editorCopy.AcceptsReturn = Me.editor.AcceptsReturn
            Me.editorCopy.AcceptsTab = Me.editor.AcceptsTab
            Me.editorCopy.ScrollBars = Me.editor.ScrollBars
        End Sub

#End Region 'Private Unshadowed Methods

#Region "ResolveControlAppearance Override"

        ''' <summary>
        ''' Importent! Overriding the base ResolveControlAppearance.
        ''' </summary>
        Protected Friend Overrides Sub ResolveControlAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' The control's own Appearance is merged first. Any property it sets is marked on
            ' appData, so every fallback below skips that property.
            If Me.HasAppearance Then
                ' Like all other controls return form the appearance any properties that appearance specifies.
                '
                Me.Appearance.MergeData(appData, requestedProps)
            End If

            ' If backcolor is not set in the appearance, then inherit the backcolor
            ' of the current control.
            '
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                appData.BackColor = Me.BackColor
                ' Clearing the bit tells the caller this property is resolved. Example: a request
                ' for BackColor or ForeColor with neither set in the appearance gets both from the
                ' control, and requestedProps comes back with both bits removed.
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If


            ' If ForeColor is not set in the appearance, then inherit the forecolor
            ' of the current control.
            '
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appData.ForeColor = Me.ForeColor
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If


            ' If backcolorDisabled is not set in the appearance, then use the
            ' system control color.
            '
            If (requestedProps And AppearancePropFlags.BackColorDisabled) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColorDisabled) Then
                ' Disabled colors come from system colors rather than from the control, so a
                ' disabled editor keeps the platform look whatever BackColor is set to.
                appData.BackColorDisabled = System.Drawing.SystemColors.Control
                requestedProps = requestedProps And Not AppearancePropFlags.BackColorDisabled
            End If


            ' If ForeColorDisabled is not set in the appearance, then use the
            ' system dark control color.
            '
            If (requestedProps And AppearancePropFlags.ForeColorDisabled) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColorDisabled) Then
                appData.ForeColorDisabled = System.Drawing.SystemColors.ControlDark
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColorDisabled
            End If


            ' If borderColor is not set in the appearance, then inherit the forecolor
            ' of the current control.
            '
            If (requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                ' With no border color in the appearance, the border takes the control's
                ' ForeColor, so it follows the text color.
                appData.BorderColor = Me.ForeColor
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If

            ' Now do the ImageBackgrounds
            If (requestedProps And AppearancePropFlags.ImageBackground) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageBackground) Then
                ' The image is filled only when appData still holds none, but the request bit is
                ' cleared in both cases.
                If appData.ImageBackground Is Nothing Then
                    appData.ImageBackground = Me.BackgroundImage
                End If
                requestedProps = requestedProps And Not AppearancePropFlags.ImageBackground
            End If

            If (requestedProps And AppearancePropFlags.Cursor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.Cursor) Then
                ' Same rule as the background image: the control's Cursor is used only when
                ' appData has no cursor yet.
                If appData.Cursor Is Nothing Then
                    appData.Cursor = Me.Cursor
                End If
                requestedProps = requestedProps And Not AppearancePropFlags.Cursor
            End If

        End Sub

#End Region 'ResolveControlAppearance

#Region "Editor Mouse Handling"

        Private Sub OnEditorMouseDown(ByVal sender As Object, ByVal e As EmbeddableMouseDownEventArgs)
            Try
                Me.bypassMouseHandlingValue = True
            Finally
                Me.bypassMouseHandlingValue = False
            End Try
        End Sub

        Private Sub OnEditorMouseUp(ByVal sender As Object, ByVal e As EmbeddableMouseEventArgs)
            Try
                Me.bypassMouseHandlingValue = True
            Finally
                Me.bypassMouseHandlingValue = False
            End Try
        End Sub

#End Region 'Editor Mouse Handling

#Region "Obsoleted Properties"

        ' This property is implemented only to suppress the IDE from displaying
        ' the property in the Property Window.
        '
        <LocalizedCategory("LC_Design"), _
        System.ComponentModel.Editor(GetType(Infragistics.Shared.AboutDialogEditor), _
        GetType(UITypeEditor)), _
        LocalizedDescription("LD_UltraTextEditor_P_About"), _
        EditorBrowsable(EditorBrowsableState.Never), _
        DesignOnly(True), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        ParenthesizePropertyName(True)> _
        Public ReadOnly Property About() As Object
            Get
                ' Returns Nothing. The attributes attach a design-time dialog editor and keep the
                ' property out of code completion and serialization.
                Return Nothing
            End Get
        End Property

        ' Interfaces.
        '
        Private ReadOnly Property IUltraLicensedComponent_License() As UltraLicense Implements IUltraLicensedComponent.License
            Get
                ' Returns the license stored by the constructor, which may be Nothing.
                Return Me.license
            End Get
        End Property

#End Region 'Obsoleted Properties

#Region "Shadowed Properties"

        <EditorBrowsable(EditorBrowsableState.Never), _
        Browsable(False)> _
        Public Overrides Property BackColor() As Color
            Get
                Return MyBase.BackColor
            End Get
            Set(ByVal Value As Color)
                ' Writing the appearance as well keeps it in step with the control, so the color
                ' is picked up by the appearance merge in ResolveControlAppearance.
                MyBase.BackColor = Value

                ' Ensure that the backcolor setting is propogated to the appearance.
                '
                Me.Appearance.BackColor = Value
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never), _
        Browsable(False)> _
        Public Overrides Property BackgroundImage() As Image
            Get
                Return MyBase.BackgroundImage
            End Get
            Set(ByVal Value As Image)
                ' The image is mirrored into Appearance.ImageBackground for the same reason as
                ' BackColor.
                MyBase.BackgroundImage = Value

                ' Ensure that the background image setting is propogated to the appearance.
                '
                Me.Appearance.ImageBackground = Value

            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never), _
         Browsable(False)> _
        Public Overrides Property ForeColor() As Color
            Get
                Return MyBase.ForeColor
            End Get
            Set(ByVal Value As Color)
                ' ForeColor is mirrored into the appearance. It also feeds the border-color
                ' fallback in ResolveControlAppearance.
                MyBase.ForeColor = Value

                ' Ensure that the forecolor setting is propogated to the appearance.
                '
                Me.Appearance.ForeColor = Value

            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never), _
         Browsable(False)> _
        Public Overrides Property Cursor() As Cursor
            Get
                Return MyBase.Cursor
            End Get
            Set(ByVal Value As Cursor)
                ' Mirrored into Appearance.Cursor, which takes precedence over the control
                ' fallback when appearances are resolved.
                MyBase.Cursor = Value

                ' Ensure that the cursor setting is propogated to the appearance.
                Me.Appearance.Cursor = Value

            End Set
        End Property


#End Region 'Shadowed Properties

#Region "Editor Creation"

        ''' <summary>
        ''' Factory the base class calls to create the plain text editor; subclasses override it to
        ''' supply their own editor type.
        ''' </summary>
        Protected Overrides Function CreateEditorWithText() As EditorWithText
            Return New EditorWithText()
        End Function

        Protected Overrides Function CreateEditorWithText(ByVal owner As EmbeddableEditorOwnerBase) As EditorWithText
            ' This overload links the new editor to the given owner through the editor's
            ' constructor.
            Return New EditorWithText(owner)
        End Function

        Protected Overrides Function CreateOwner() As EmbeddableEditorOwnerBase
            ' Returns a new owner on each call, separate from the embeddableOwner built in the
            ' constructor.
            Return New EditorWithTextOwner(Me)
        End Function

#End Region 'Editor Creation

    End Class 'UltraTextEditor

#Region "EditorWithTextOwner Class"

    ''' <summary>
    ''' The editor's owner.
    ''' </summary>
    Public Class EditorWithTextOwner
        Inherits TextEditorControlOwnerBase

        Private control As UltraTextEditor = Nothing
        ''' <summary>
        ''' Both fields are captured once in the constructor. The editor field keeps the
        ''' ControlEditor seen at that moment.
        ''' </summary>
        Private editor As EditorWithText = Nothing

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="EditorWithTextOwner" /> class.
        ''' </summary>
        ''' <param name="control">The control that owns the editor.</param>
        Public Sub New(ByVal control As UltraTextEditor)
            MyBase.New(control)

            ' The check runs after MyBase.New has already received the value. A Nothing control
            ' raises ArgumentException with a localized message.
            If control Is Nothing Then
                ' Don't hardcode the string.
                '
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_3"))
            End If

            Me.control = control

            Me.editor = control.ControlEditor
        End Sub

#End Region 'Constructor

#Region "IFormattedTextEditorOwner Members"

        Public Overrides Function GetPasswordChar(ByVal ownerContext As Object, ByRef passwordChar As Char) As Boolean
            ' Always returns True, even when the character is NullChar, so the caller always takes
            ' the control's current PasswordChar.
            passwordChar = Me.control.PasswordChar
            Return True
        End Function

        Public Overrides Function WrapText(ByVal ownerContext As Object) As Boolean
            ' Wrapping follows the control's WordWrap flag on every query.
            Return Me.control.WordWrap
        End Function

        Public Overrides Function DrawAsActive(ByVal ownerContext As Object) As DefaultableBoolean
            ' Priority order: design mode draws as active, and a disabled control draws as
            ' inactive. An always-in-edit control with a non-Standard style is active when focused
            ' or hovered. Otherwise Default is returned unless the form is inactive.
            If DesignMode Then
                Return DefaultableBoolean.True
            End If

            If Not Me.control.Enabled Then
                Return DefaultableBoolean.False
            End If

            ' Example: AlwaysInEditMode is on, DisplayStyle is not Standard, there is no focus and
            ' the mouse is over the element, so the result is True. When the mouse leaves, it
            ' becomes False, which is why the UI element dirties itself on enter and leave.
            If Me.control.AlwaysInEditMode AndAlso Me.control.DisplayStyle <> EmbeddableElementDisplayStyle.Standard Then

                If control.ContainsFocus Then
                    Return DefaultableBoolean.True
                End If

                Dim element As UltraTextEditorUIElement = Me.control.UIElement
                ' When the UI element is Nothing, the method falls through to the active-form test
                ' below instead of returning here.
                If Not element Is Nothing Then
                    If element.IsMouseOverElement Then
                        Return DefaultableBoolean.True
                    End If

                    Return DefaultableBoolean.False
                End If
            End If

            TextEditorControlBase.GetParentForm(Me.control)
            ' A Standard display style skips this test and returns Default, even on an inactive
            ' form.
            If Me.control.DisplayStyle <> EmbeddableElementDisplayStyle.Standard AndAlso _
                Not Infragistics.Win.Utilities.IsControlOnActiveForm(Me.control) Then
                Return DefaultableBoolean.False
            End If

            Return DefaultableBoolean.Default
        End Function

        ''' <summary>
        ''' Returns the ScrollBars to show in the TextBox.
        ''' </summary>
        ''' <param name="ownerContext">The context context object.</param>
        ''' <returns>Returns the ScrollBars to show in the TextBox.</returns>
        Public Overrides Function GetTextBoxScrollBars(ByVal ownerContext As Object) As System.Windows.Forms.ScrollBars
            ' Read fresh on each call, so a Scrollbars change shows up the next time the editor
            ' asks.
            Return Me.control.Scrollbars
        End Function

#End Region  ' IFormattedTextEditorOwner Members

        Public Overrides Function IsKeyMapped(ByVal keyData As System.Windows.Forms.Keys, ByVal element As EmbeddableUIElementBase) As Boolean
            ' This check must come before the general Tab rule, or Tab would always be mapped.
            ' Example: with AcceptsTab True and Multiline False, Tab returns True; with Multiline
            ' True, it returns False. Shift+Tab is never matched here.
            If keyData = (Keys.Tab) AndAlso Me.control.AcceptsTab AndAlso Me.control.Multiline Then
                ' always disable Tab key (default text box behavior) if AcceptsTab is true and 
                ' the TextEditor is multiline.
                Return False
            End If

            If keyData = Keys.Tab OrElse keyData = (Keys.Shift Or Keys.Tab) Then
                Return True
            End If

            ' Enter is reported as unmapped only when both Multiline and AcceptsReturn are on. In
            ' every other case it falls through to the checks below.
            If keyData = Keys.Enter AndAlso Me.control.Multiline AndAlso Me.control.AcceptsReturn Then
                ' always disable Enter key (default text box behavior) if AcceptsReturn is true and 
                ' the TextEditor is multiline.
                Return False
            End If

            ' Masking with KeyCode strips the modifiers, so Space combined with Shift, Ctrl or Alt
            ' is also reported as unmapped.
            If (keyData And Keys.KeyCode) = Keys.Space Then
                Return False
            End If

            ' Any remaining key is answered by the control's InternalIsInputKey.
            Return Me.control.InternalIsInputKey(keyData)
        End Function

    End Class 'EditorWithTextOwner

#End Region 'EditorWithTextOwner Class

#Region "UltraTextEditorUIElement Class"

    ''' <summary>
    ''' The UIElement class for the UltraTextEditor
    ''' </summary>
    Public Class UltraTextEditorUIElement
        Inherits ControlUIElementBase

#Region "Private Vars"

        ''' <summary>
        ''' Hover flag set by OnMouseEnter and cleared by OnMouseLeave. IsMouseOverElement uses it
        ''' only when no embeddable descendant exists.
        ''' </summary>
        Private mouseOver As Boolean = False

#End Region 'Private Vars

#Region "Constructor"

        ''' <summary>
        ''' Constructor for UltraTextEditorHostElement
        ''' </summary>
        ''' <param name="ultraTextEditor">UltraTextEditor</param>
        Public Sub New(ByVal ultraTextEditor As UltraTextEditor)
            MyBase.New(ultraTextEditor, ultraTextEditor)

        End Sub

#End Region 'Constructor

#Region "Overrides"

        Protected Overrides Sub PositionChildElements()
            Dim editorControl As UltraTextEditor = TryCast(Me.Control, UltraTextEditor)
            ' Children are rebuilt on each layout, but the editor element is reused. The old
            ' collection is detached, the existing EditorWithTextUIElement is pulled out of it,
            ' and GetEmbeddableElement then updates that element or creates a new one.
            Dim oldChildElementsCollection As UIElementsCollection = Me.childElementsCollection

            ' Reset the child elements collection; existing elements are extracted
            ' from the old collection below.
            If Me.childElementsCollection IsNot Nothing Then
                Me.childElementsCollection = Nothing
            End If

            ' Try to extract the EditorWithTextElement.
            ' 
            Dim editorElement As EditorWithTextUIElement = DirectCast(UIElement.ExtractExistingElement(oldChildElementsCollection, GetType(EditorWithTextUIElement), True), EditorWithTextUIElement)

            ' Recorded before the call so that mouse events are hooked only on a newly created
            ' element. A reused element is therefore never hooked twice.
            Dim createdEditorElement As Boolean = editorElement Is Nothing

            editorElement = TryCast(editorControl.ControlEditor.GetEmbeddableElement(Me, editorControl.Owner, editorControl, True, True, True, editorElement), EditorWithTextUIElement)
            ' The editor element fills the area inside the control's borders.
            editorElement.Rect = Me.RectInsideBorders
            Me.ChildElements.Add(editorElement)

            If createdEditorElement Then
                editorControl.HookIntoEditorMouseEvents(editorElement)
            End If

        End Sub

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim textEditor As UltraTextEditor = DirectCast(MyBase.Control, UltraTextEditor)
            ' Appearance requests for this element are delegated to the control's
            ' ResolveAppearance.
            textEditor.ResolveAppearance(appearance, requestedProps)
        End Sub

        Protected Overrides Function OnPreMouseDown(ByRef msgInfo As MouseMessageInfo) As Boolean
            Dim editorControl As UltraTextEditor = DirectCast(Me.Control, UltraTextEditor)
            ' While the control's BypassMouseHandling is set, the method returns True without
            ' running the base mouse-down handling.
            If Not editorControl Is Nothing AndAlso editorControl.BypassMouseHandling Then
                Return True
            End If

            Return MyBase.OnPreMouseDown(msgInfo)
        End Function

        Protected Overrides Function OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
            Dim editorControl As UltraTextEditor = DirectCast(Me.Control, UltraTextEditor)
            ' The mouse-up counterpart of OnPreMouseDown, with the same bypass rule.
            If Not editorControl Is Nothing AndAlso editorControl.BypassMouseHandling Then
                Return True
            End If

            Return MyBase.OnMouseUp(e)
        End Function

#End Region ' Overrides

#Region "Properties"

        Public Overrides ReadOnly Property BorderSides() As Border3DSide
            Get

                ' Returns all four sides plus Middle on every call, whatever border style is set.
                Return Border3DSide.Top _
                     Or Border3DSide.Left _
                     Or Border3DSide.Bottom _
                     Or Border3DSide.Right _
                     Or Border3DSide.Middle
            End Get
        End Property

#End Region ' Properties

#Region "Hot Track"

        Protected Overrides Sub OnMouseEnter()
            Me.mouseOver = True
            Dim editorControl As UltraTextEditor = TryCast(Me.Control, UltraTextEditor)

            ' Only always-in-edit controls rebuild on hover, because DrawAsActive's hover test
            ' applies only to them.
            If (editorControl.AlwaysInEditMode) Then
                Me.DirtyChildElements()
            End If

            MyBase.OnMouseEnter()
        End Sub

        Protected Overrides Sub OnMouseLeave()
            Me.mouseOver = False
            Dim editorControl As UltraTextEditor = TryCast(Me.Control, UltraTextEditor)

            ' Mirrors OnMouseEnter, so an always-in-edit control rebuilds when the pointer leaves
            ' and the hover state is dropped.
            If (editorControl.AlwaysInEditMode) Then
                Me.DirtyChildElements()
            End If

            MyBase.OnMouseLeave()
        End Sub

        Friend ReadOnly Property IsMouseOverElement() As Boolean
            Get
                ' The embeddable descendant's hot-tracking state is preferred. The local mouseOver
                ' flag is used only when that descendant is missing.
                If Not Me.EmbeddableElement Is Nothing Then
                    Return Me.EmbeddableElement.IsHotTracking
                End If

                Return Me.mouseOver
            End Get
        End Property

        ''' <summary>
        ''' The embeddable UIElement belonging to the control.
        ''' </summary>
        Friend ReadOnly Property EmbeddableElement() As EmbeddableUIElementBase
            Get
                ' Searched on each access, so it reflects the element most recently placed by
                ' PositionChildElements.
                Return TryCast(Me.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
            End Get
        End Property

#End Region  ' HotTrack

    End Class

#End Region 'UltraTextEditorUIElement Class

#Region "UltraTextEditorDesigner"

    ''' <summary>
    ''' Necessary to pull down when docking. 
    ''' </summary>
    Public Class UltraTextEditorDesigner
        Inherits TextEditorControlBaseDesigner

#Region "SelectionRules Property"

        Public Overrides ReadOnly Property SelectionRules() As SelectionRules
            Get
                Dim ate As UltraTextEditor = TryCast(Me.Control, UltraTextEditor)

                ' For auto-sized single-line editors, the top and bottom sizing handles are
                ' removed while width stays adjustable. Multiline or non-auto-sized instances keep
                ' the base rules.
                If (Not ate Is Nothing) AndAlso ate.AutoSize AndAlso Not ate.Multiline Then
                    ' Not sizeable vertically.
                    Return MyBase.SelectionRules And Not System.Windows.Forms.Design.SelectionRules.TopSizeable _
                                                 And Not System.Windows.Forms.Design.SelectionRules.BottomSizeable
                Else
                    Return MyBase.SelectionRules
                End If
            End Get
        End Property

#End Region 'SelectionRules Property

    End Class 'UltraTextEditorDesigner

#End Region 'UltraTextEditorDesigner

End Namespace
