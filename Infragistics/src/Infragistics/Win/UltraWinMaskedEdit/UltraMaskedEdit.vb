#Region "Imports"

Option Strict On

Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win
Imports Infragistics.Shared
Imports System
Imports System.Globalization
Imports System.ComponentModel
Imports System.Security.Permissions

#End Region

Namespace Infragistics.Win.UltraWinMaskedEdit


    ''' <summary>
    ''' An (<see cref="EditorButtonControlBase"/>) that provides a masked editor where an input mask is applied to the data entry/formatting.  
    ''' This control also provides the specialized functionality for maniuplating and controling the data entry (see <see cref="Infragistics.Win.UltraWinMaskedEdit.MaskedEditAction"/> for more info).
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">The <b>UltraMaskedEdit</b> control is an Windows Forms control suited for the display and entry of text where you want more rigorous adherence to a 
    ''' set of rules on what characters which characters can exist at specific locations within the text.  Additionally the control can provide the means for automatic formatting 
    ''' of characters to match regional cultural settings. For instance a telephone number mask could be applied to the control so that as numerals are typed in the control
    ''' the control automatically formats them into the proper culture relevent format for a phone number. The type of data entered by the user can be controlled by the specifying an input mask. 
    ''' An input mask serves several purposes.  It determines the number of characters that can be entered, which characters are acceptable for each char position, and how the text
    ''' will look as the user progressively types until the text is completely entered (for more details see <see cref="Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit.InputMask"/> ).</p>
    ''' </remarks>
    <Designer(GetType(Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEditDesigner)), ToolboxBitmap(GetType(Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit))> _
    <DefaultProperty("EditAs")> _
    <DefaultEvent("MaskChanged")> _
    Public Class UltraMaskedEdit
        Inherits Infragistics.Win.UltraWinEditors.EditorButtonControlBase
        Implements IUltraLicensedComponent, IProvidesEmbeddableEditor, IEditType

        ' Tracks the masked edit control that is currently being validated.
        '
        Private Shared maskedEditCurrentlyBeingValidated As UltraMaskedEdit = Nothing

#Region "Events"

#Region "DataTypeChanged"

        ''' <summary>
        ''' Fired by the control when the data was auto-sensed and the type has changed (e.g. from string to int, or vice versa).
        ''' </summary>
        ''' <seealso cref="UltraMaskedEdit.EditAs"/>
        <LocalizedDescription("LD_UltraMaskedEdit_E_DataTypeChanged")> _
        Public Event DataTypeChanged(ByVal sender As Object, ByVal e As DataTypeChangedEventArgs)

#End Region ' DataTypeChanged

#Region "MaskChanged"

        ''' <summary>
        ''' Fired when the InputMask is Changed.
        ''' </summary>
        ''' <seealso cref="UltraMaskedEdit.InputMask"/>
        <LocalizedDescription("LD_UltraMaskedEdit_E_MaskChanged")> _
        Public Event MaskChanged(ByVal sender As Object, ByVal e As MaskChangedEventArgs)

#End Region ' MaskChanged

#Region "InvalidOperation"
        ''' <summary>
        ''' Fired by the control when a request is made to perform an invalid operation.
        ''' </summary>
        ''' <seealso cref="InvalidChar"/>
        <LocalizedDescription("LD_UltraMaskedEdit_E_InvalidOperation")> _
        Public Event InvalidOperation(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinMaskedEdit.InvalidOperationEventArgs)
#End Region ' InvalidOperation

#Region "InvalidChar"
        ''' <summary>
        ''' Fired when a character is not valid for the current position within the specified mask.
        ''' </summary>
        ''' <seealso cref="InvalidOperation"/>
        <LocalizedDescription("LD_UltraMaskedEdit_E_InvalidChar")> _
        Public Event InvalidChar(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinMaskedEdit.InvalidCharEventArgs)
#End Region ' InvalidChar

#Region "MaskValidationError"

        ''' <summary>
        ''' Raised from OnLeave when an initialized control loses focus without complete input.
        ''' Handlers can ask for a beep, a revert to the assigned value or text, or for focus to be
        ''' kept.
        ''' </summary>
        <LocalizedDescription("LD_UltraMaskedEdit_E_MaskValidationError")> _
        Public Event MaskValidationError(ByVal sender As Object, ByVal e As MaskValidationErrorEventArgs)

#End Region ' MaskValidationError

#Region "ValueChanged"

        ''' <summary>
        ''' Raised on every value change in the internal editor, after TextChanged.
        ''' </summary>
        <LocalizedDescription("LDR_UltraMaskedEdit_E_ValueChanged")> _
        Public Event ValueChanged As EventHandler

#End Region ' ValueChanged

#End Region ' Events

#Region "Member Variables"


        ' Set to null if a license was not validated.
        '
        Private license As UltraLicense = Nothing

        ' a private version of the editor to be used internally
        '
        Private _externalEditor As EditorWithMask = Nothing
        ' The next three take no initializer: the base constructor reads DefaultSize, which creates
        ' them, and an initializer would drop them after it.
        ''' <summary>
        ''' Owned and disposed by this control. Its event handlers are attached in MaskEditor and
        ''' removed in Dispose.
        ''' </summary>
        Private _internalEditor As EditorWithMask

        Private _editorOwnerInfo As EmbeddableEditorOwnerBase

        Private element As Infragistics.Win.UltraWinMaskedEdit.MaskedEditControlUIElement

        Private _autoSize As Boolean = True
        Private _borderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
        Private _appearanceHolder As AppearanceHolder = Nothing
        Private _maskLiteralsAppearanceHolder As AppearanceHolder = Nothing
        Private _promptCharacterAppearanceHolder As AppearanceHolder = Nothing
        Private _eventManager As Infragistics.Win.UltraWinMaskedEdit.EventManager = Nothing

        Private _cultureInfo As System.Globalization.CultureInfo = Nothing

        Private _inputMask As String = Nothing
        Private _editAs As EditAsType = EditAsType.AutoSense
        ''' <summary>
        ''' Kind sensed at the last Value assignment in AutoSense. It stays AutoSense until
        ''' something is sensed.
        ''' </summary>
        Private cachedAutoSensedType As EditAsType = EditAsType.AutoSense
        Private cachedInputMask As String = Nothing
        Private _promptChar As Char = "_"c
        Private _padChar As Char = " "c
        Private _displayMode As MaskMode = DEFAULT_DISPLAY_MODE
        Private _dataMode As MaskMode = DEFAULT_DATA_MODE
        Private _clipMode As MaskMode = DEFAULT_CLIP_MODE
        Private _nullable As Boolean = True
        Private selectAllInGotFocus As Boolean = True
        Private _padding As Integer = DEFAULT_PADDING
        ''' <summary>
        ''' Last assigned Value and Text. Assigning Text clears origData. While textModifiedFlag is
        ''' False, the Text and Value getters return these as assigned.
        ''' </summary>
        Private origData As Object = Nothing
        Private origText As String = Nothing
        Private textModifiedFlag As Boolean = False
        ''' <summary>
        ''' Created on first use in StartLostFocusTimer.
        ''' </summary>
        Private lostFocusTimer As System.Windows.Forms.Timer = Nothing
        Private _readOnly As Boolean = False
        Private ignoreOnLeave As Boolean = False

        Private _subObjectPropChangeHandler As SubObjectPropChangeEventHandler = Nothing

        Private _displayStyle As EmbeddableElementDisplayStyle = EmbeddableElementDisplayStyle.Standard

        Private _spinButtonStyle As UIElementButtonStyle = UIElementButtonStyle.Button

        Private _minValue As Object = Nothing
        Private _maxValue As Object = Nothing

        ''' <summary>
        ''' Runtime type of the last auto-sensed Value. It takes priority over sensing in
        ''' GetDataType.
        ''' </summary>
        Private currentDataType As System.Type = Nothing

        Friend Const DEFAULT_PADDING As Integer = 1
        Friend Const DEFAULT_PROMPT_CHAR As Char = "_"c
        Friend Const DEFAULT_PAD_CHAR As Char = " "c
        Friend Const DEFAULT_DISPLAY_MODE As MaskMode = MaskMode.IncludeBoth
        Friend Const DEFAULT_DATA_MODE As MaskMode = MaskMode.IncludeLiterals
        Friend Const DEFAULT_CLIP_MODE As MaskMode = MaskMode.IncludeLiterals

        Private _nullText As String = Nothing

        ''' <summary>
        ''' True only while OnMouseDown runs.
        ''' </summary>
        Private inMouseDown As Boolean = False
        Private _tabNavigation As MaskedEditTabNavigation = MaskedEditTabNavigation.NextSection

#End Region ' Member Variables

#Region "Constructor/Destruction"

        ''' <summary>
        ''' Creates an instance of a <see cref="UltraMaskedEdit"/>
        ''' </summary>
        Public Sub New()

            ' A FileNotFoundException during license validation is ignored. The license stays
            ' Nothing and construction continues.
            Try
                ' initialize the license
                '
                license = TryCast(LicenseManager.Validate(GetType(UltraMaskedEdit), Me), UltraLicense)
            Catch ex As System.IO.FileNotFoundException
            End Try
            Me.Initialize()
        End Sub

        ''' <summary>
        ''' Walks up the owner's base types until one passes DisposableObject.HasSamePublicKey. Each
        ''' step must remain a strict subclass of Control. Reaching Control itself, or a type
        ''' outside Control, throws, and so does a Nothing owner.
        ''' </summary>
        Public Sub New(ByVal owner As Object)

            If owner Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_5"), SR.GetString("LE_V2_Exception_37"))
            End If
            Dim ownerType As System.Type = owner.GetType
            While ((Not DisposableObject.HasSamePublicKey(ownerType)))
                If (ownerType IsNot GetType(Control)) AndAlso (ownerType.IsSubclassOf(GetType(Control))) Then
                    ownerType = ownerType.BaseType
                Else
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_5"), SR.GetString("LE_V2_Exception_37"))
                End If
            End While
            Me.Initialize()
        End Sub

        Private Sub Initialize()

            Me.SetStyle(ControlStyles.DoubleBuffer, False)
            Me.SetStyle(ControlStyles.Selectable, True)

            ' Reset sends the selected-text colour resets through their setters. That creates the
            ' internal editor and the UI element here.
            Me.Reset()
            ' Cleared directly after Reset, so no MaskChanged is raised during construction.
            Me._inputMask = Nothing
            Me.BackColor = System.Drawing.SystemColors.Window
        End Sub


        ''' <summary>
        ''' Overridden. see base class for more info.
        ''' </summary>
        <Browsable(False), _
        EditorBrowsable(EditorBrowsableState.Never), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property BackColor() As System.Drawing.Color
            Get
                Return MyBase.BackColor
            End Get
            Set(ByVal Value As Color)

                MyBase.BackColor = Value
            End Set
        End Property


        ''' <summary>
        ''' Overridden. Hides the designer visiblity of the <b>ForeColor</b> property and adds the 
        ''' <see cref="System.ComponentModel.EditorBrowsableAttribute"/> attribute so that the property will 
        ''' not browsable from the VB.Net editor (requires c# format).
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
            Browsable(False), _
            EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property ForeColor() As System.Drawing.Color
            Get
                Return MyBase.ForeColor
            End Get
            Set(ByVal Value As Color)

                MyBase.ForeColor = Value
            End Set
        End Property

        ''' <summary>
        ''' Overridden. Hides the designer visiblity of the <b>BackgroundImage</b> property and adds the 
        ''' <see cref="System.ComponentModel.EditorBrowsableAttribute"/> attribute so that the property will 
        ''' not browsable from the VB.Net editor (requires c# format).
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
            Browsable(False), _
            EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property BackgroundImage() As Image
            Get
                Return MyBase.BackgroundImage
            End Get
            Set(ByVal Value As Image)

                MyBase.BackgroundImage = Value
            End Set
        End Property

        ''' <summary>
        ''' Overridden. Hides the designer visiblity of the <b>Cursor</b> property and adds the 
        ''' <see cref="EditorBrowsableAttribute"/> attribute so that the property will not browsable from 
        ''' the VB.Net editor (requires c# format).
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False), _
        EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property Cursor() As Cursor
            Get
                Return MyBase.Cursor
            End Get
            Set(ByVal Value As Cursor)

                MyBase.Cursor = Value
            End Set
        End Property

        ''' <summary>
        ''' Overridden. Hides the designer visiblity of the <b>Font</b> property and adds the 
        ''' <see cref="EditorBrowsableAttribute"/> attribute so that the property will not browsable from 
        ''' the VB.Net editor (requires c# format).
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False), _
        EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property Font() As Font
            Get
                Return MyBase.Font
            End Get
            Set(ByVal Value As Font)

                MyBase.Font = Value
            End Set
        End Property

        ''' <summary>
        ''' The embeddable editor associated with this control. The object returned 
        ''' by this property is a clone of the control's internal editor.
        ''' </summary>
        ''' <seealso cref="IProvidesEmbeddableEditor"/>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False), _
        EditorBrowsable(EditorBrowsableState.Never)> _
        Public ReadOnly Property Editor() As EmbeddableEditorBase Implements IProvidesEmbeddableEditor.Editor
            Get
                If Me._externalEditor Is Nothing Then
                    ' The clone is made once and then kept. Settings shared by both editors must
                    ' be written to each. That is why several setters also update _externalEditor,
                    ' but only when it already exists.
                    Me._externalEditor = TryCast(Me.MaskEditor.Clone(Me.EditorOwnerInfo), EditorWithMask)
                    Me.OnEditorCreated(Me._externalEditor, False)
                End If
                Return Me._externalEditor
            End Get
        End Property

        Friend ReadOnly Property EditorOwnerInfo() As EmbeddableEditorOwnerBase
            Get
                If Me._editorOwnerInfo Is Nothing Then
                    Me._editorOwnerInfo = New MaskedEditEmbeddableEditorOwner(Me)
                End If

                Return Me._editorOwnerInfo
            End Get
        End Property

        Friend ReadOnly Property MaskEditor() As EditorWithMask
            Get
                If Me._internalEditor Is Nothing Then

                    ' Created on first use. Initialize reaches this getter through Reset, via the
                    ' selected-text colour resets, so the internal editor exists from construction
                    ' until Dispose.
                    Me._internalEditor = New EditorWithMask
                    AddHandler Me._internalEditor.InvalidChar, AddressOf Me.MaskEditor_OnInvalidChar
                    AddHandler Me._internalEditor.InvalidOperation, AddressOf Me.MaskEditor_OnInvalidOperation
                    AddHandler Me._internalEditor.ValueChanged, AddressOf Me.MaskEditor_OnTextChanged
                    Me._internalEditor.DisplayNullTextWhenNotFocused = True

                    ' Reading ControlUIElement creates the control's UI element if needed, so
                    ' UIElement is non-null once the internal editor exists. Setters such as
                    ' EditAs, PromptChar, ReadOnly and CultureInfo call UIElement without a null
                    ' check and depend on this.
                    Dim maskEditUIElement As EditorWithMaskEmbeddableUIElement = _
                        CType(Me.ControlUIElement.GetDescendant(GetType(EditorWithMaskEmbeddableUIElement)), _
                        EditorWithMaskEmbeddableUIElement)

                    ' The editor takes the TabNavigation set before it existed. Later changes are
                    ' pushed by the TabNavigation setter.
                    Me._internalEditor.TabNavigation = TabNavigation

                    Me.OnEditorCreated(Me._internalEditor, True)
                End If

                Return Me._internalEditor
            End Get
        End Property

        ''' <summary>
        ''' Any edit marks the text modified, so Text and Value stop returning origText and origData
        ''' and read from the editor. TextChanged is raised before ValueChanged.
        ''' </summary>
        Private Sub MaskEditor_OnTextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Me.textModifiedFlag = True

            ' Child elements are rebuilt while IsShowingNullText holds, so the display follows the
            ' new value.
            If Me.IsShowingNullText AndAlso Not Me.UIElement Is Nothing Then
                Me.UIElement.DirtyChildElements()
            End If

            Me.OnTextChanged(e)
            Me.OnValueChanged(e)
        End Sub

        ''' <summary>
        ''' Called when a character is not valid for the current position within the specified mask.
        ''' </summary>
        ''' <param name="e">Event arguments</param>
        ''' <seealso cref="OnInvalidOperation"/>
        Private Sub MaskEditor_OnInvalidChar(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinMaskedEdit.InvalidCharEventArgs)
            Me.OnInvalidChar(e)
        End Sub

        Private Sub MaskEditor_OnInvalidOperation(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinMaskedEdit.InvalidOperationEventArgs)
            Me.OnInvalidOperation(e)
        End Sub

        ''' <summary>
        ''' Overridden. Performs any steps necessary to prepare to the object to be finalized.
        ''' </summary>
        ''' <param name="disposing">True if being called from <see cref="System.IDisposable.Dispose"/></param>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not Me._internalEditor Is Nothing Then
                    If Me._internalEditor.IsInEditMode Then
                        Me._internalEditor.ExitEditMode(True, False)
                    End If
                    ' Removing the handlers leaves the disposed editor holding no delegates into
                    ' this control.
                    RemoveHandler Me._internalEditor.InvalidChar, AddressOf Me.MaskEditor_OnInvalidChar
                    RemoveHandler Me._internalEditor.InvalidOperation, AddressOf Me.MaskEditor_OnInvalidOperation
                    RemoveHandler Me._internalEditor.ValueChanged, AddressOf Me.MaskEditor_OnTextChanged
                    Me._internalEditor.Dispose()
                End If

                Me._internalEditor = Nothing

                If Not Me.element Is Nothing Then
                    Me.element.Dispose()
                End If

                Me.element = Nothing

                If Not Me._externalEditor Is Nothing Then
                    Me._externalEditor.Dispose()
                End If

                Me._externalEditor = Nothing

                ' If this control is the one currently being validated, clear it
                ' because the control is getting disposed.

                If Me Is UltraMaskedEdit.maskedEditCurrentlyBeingValidated Then
                    ' A slot left pointing at a disposed control would make every other masked
                    ' edit skip validation in OnLeave.
                    UltraMaskedEdit.maskedEditCurrentlyBeingValidated = Nothing
                End If
                '
                If Not Me.lostFocusTimer Is Nothing Then
                    ' The handler is detached before disposal so that no pending tick reaches this
                    ' control.
                    RemoveHandler Me.lostFocusTimer.Tick, AddressOf Me.LostFocusTimerTick
                    Me.lostFocusTimer.Dispose()
                    Me.lostFocusTimer = Nothing
                End If

                If Not Me._appearanceHolder Is Nothing Then
                    ' Detached first, so nothing raised by the reset reaches this control.
                    RemoveHandler Me._appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me._appearanceHolder.Reset()
                    Me._appearanceHolder = Nothing
                End If

                If Not Me._maskLiteralsAppearanceHolder Is Nothing Then
                    RemoveHandler Me._maskLiteralsAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me._maskLiteralsAppearanceHolder.Reset()
                    Me._maskLiteralsAppearanceHolder = Nothing
                End If

                If Not Me._promptCharacterAppearanceHolder Is Nothing Then
                    RemoveHandler Me._promptCharacterAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me._promptCharacterAppearanceHolder.Reset()
                    Me._promptCharacterAppearanceHolder = Nothing
                End If

                If Not Me.license Is Nothing Then
                    Me.license.Dispose()
                    Me.license = Nothing
                End If
            End If

            ' Always call the base dispose
            MyBase.Dispose(disposing)
        End Sub

#End Region ' Constructor/Construction

#Region "Event Overrides"


        ''' <summary>
        ''' This pattern is shared by all raisers below. The hidden event field is Nothing when no
        ''' handler is attached, and EventManager can disable the event. The in-progress count is
        ''' restored in Finally even when a handler throws.
        ''' </summary>
        Protected Overridable Sub OnMaskValidationError(ByVal e As MaskValidationErrorEventArgs)
            ' Is the event disabled?
            '
            If Not Me.MaskValidationErrorEvent Is Nothing Then

                If Me.EventManager.CanFireEvent(EventIds.MaskValidationError) Then

                    Me.EventManager.IncrementInProgress(EventIds.MaskValidationError)

                    Try
                        RaiseEvent MaskValidationError(Me, e)
                    Finally
                        Me.EventManager.DecrementInProgress(EventIds.MaskValidationError)
                    End Try
                End If
            End If
        End Sub

        Protected Overridable Sub OnValueChanged(ByVal e As EventArgs)
            ' Is the event disabled?
            '
            If Not Me.ValueChangedEvent Is Nothing Then

                If Me.EventManager.CanFireEvent(EventIds.ValueChanged) Then

                    Me.EventManager.IncrementInProgress(EventIds.ValueChanged)

                    Try
                        RaiseEvent ValueChanged(Me, e)
                    Finally
                        Me.EventManager.DecrementInProgress(EventIds.ValueChanged)
                    End Try
                End If
            End If
        End Sub

        Protected Overridable Sub OnInvalidOperation(ByVal e As Infragistics.Win.UltraWinMaskedEdit.InvalidOperationEventArgs)
            ' Is the event disabled?
            '
            If Not Me.InvalidOperationEvent Is Nothing Then

                If Me.EventManager.CanFireEvent(EventIds.InvalidOperation) Then

                    Me.EventManager.IncrementInProgress(EventIds.InvalidOperation)

                    Try
                        RaiseEvent InvalidOperation(Me, e)
                    Finally
                        Me.EventManager.DecrementInProgress(EventIds.InvalidOperation)
                    End Try
                End If
            End If
        End Sub

        Protected Overridable Sub OnInvalidChar(ByVal e As Infragistics.Win.UltraWinMaskedEdit.InvalidCharEventArgs)
            ' Is the event disabled?
            '
            If Not Me.InvalidCharEvent Is Nothing Then

                If Me.EventManager.CanFireEvent(EventIds.InvalidChar) Then

                    Me.EventManager.IncrementInProgress(EventIds.InvalidChar)

                    Try
                        RaiseEvent InvalidChar(Me, e)
                    Finally
                        Me.EventManager.DecrementInProgress(EventIds.InvalidChar)
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Event fired when the <see cref="UltraMaskedEdit.InputMask"/> is changed.
        ''' </summary>
        ''' <param name="e">MaskChangedEventArgs that provides access the current InputMask </param>
        ''' <seealso cref="InputMask"/>
        Protected Overridable Sub OnMaskChanged(ByVal e As MaskChangedEventArgs)

            ' Is the event disabled?
            '
            If Not Me.MaskChangedEvent Is Nothing Then

                If Me.EventManager.CanFireEvent(EventIds.MaskChanged) Then
                    Me.EventManager.IncrementInProgress(EventIds.MaskChanged)
                    Try
                        RaiseEvent MaskChanged(Me, e)
                    Finally
                        Me.EventManager.DecrementInProgress(EventIds.MaskChanged)
                    End Try
                End If

            End If

        End Sub

        Protected Overridable Sub OnDataTypeChanged(ByVal e As DataTypeChangedEventArgs)

            ' Is the event disabled?
            '
            If Not Me.DataTypeChangedEvent Is Nothing Then

                If Me.EventManager.CanFireEvent(EventIds.DataTypeChanged) Then

                    Me.EventManager.IncrementInProgress(EventIds.DataTypeChanged)

                    Try
                        RaiseEvent DataTypeChanged(Me, e)
                    Finally
                        Me.EventManager.DecrementInProgress(EventIds.DataTypeChanged)
                    End Try
                End If
            End If

        End Sub

#End Region ' Event Overrides

#Region "UltraMaskedEdit Properties"

#Region "Appearance"

        ''' <summary>
        ''' Provides access to the (<see cref="AppearanceBase"/>) properties for determining how the display of the text (rendering of the control) within this
        ''' editor will be affected.
        ''' </summary>
        ''' <seealso cref="IProvidesEmbeddableEditor.Editor"/>
        <LocalizedDescription("LD_UltraMaskedEdit_P_Appearance"), _
        LocalizedCategory("LC_Appearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property Appearance() As AppearanceBase

            Get

                ' Instantiate the holder if neccessary
                '
                If Me._appearanceHolder Is Nothing Then
                    ' Reading Appearance allocates the holder. Use HasAppearance to test without
                    ' creating one.
                    Me._appearanceHolder = New AppearanceHolder

                    AddHandler Me._appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' The collection is set on every read, so the holder resolves against the current
                ' Appearances collection.
                Me._appearanceHolder.Collection = Me.Appearances
                Return Me._appearanceHolder.Appearance
            End Get

            Set(ByVal Value As AppearanceBase)
                ' Nothing happens when the same appearance is already held.
                If Me._appearanceHolder Is Nothing OrElse _
                    Not Me._appearanceHolder.HasAppearance OrElse _
                    Value IsNot Me._appearanceHolder.Appearance Then

                    If Me._appearanceHolder Is Nothing Then
                        Me._appearanceHolder = New AppearanceHolder
                        AddHandler Me._appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me._appearanceHolder.Collection = Me.Appearances
                    Me._appearanceHolder.Appearance = Value

                    Me.NotifyPropChange(PropertyIds.Appearance)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Provides access to the <see cref="AppearanceBase"/> properties for determining how the display of the characters within this
        ''' editor will be affected.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
            LocalizedDescription("LD_UltraMaskedEdit_P_MaskLiteralsAppearance"), _
            LocalizedCategory("LC_Appearance")> _
        Public Property MaskLiteralsAppearance() As AppearanceBase

            Get
                If Me._maskLiteralsAppearanceHolder Is Nothing Then
                    Me._maskLiteralsAppearanceHolder = New AppearanceHolder

                    AddHandler Me._maskLiteralsAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me._maskLiteralsAppearanceHolder.Collection = Me.Appearances
                Return Me._maskLiteralsAppearanceHolder.Appearance
            End Get

            Set(ByVal Value As AppearanceBase)
                If Me._maskLiteralsAppearanceHolder Is Nothing OrElse _
                    Not Me._maskLiteralsAppearanceHolder.HasAppearance OrElse _
                    Value IsNot Me._maskLiteralsAppearanceHolder.Appearance Then

                    If Me._maskLiteralsAppearanceHolder Is Nothing Then
                        Me._maskLiteralsAppearanceHolder = New AppearanceHolder
                        AddHandler Me._maskLiteralsAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me._maskLiteralsAppearanceHolder.Collection = Me.Appearances
                    Me._maskLiteralsAppearanceHolder.Appearance = Value

                    Me.NotifyPropChange(PropertyIds.MaskLiteralsAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Determines whether or not the control contains a reference to an  <see cref="AppearanceBase"/> instance.
        ''' </summary>
        ''' <seealso cref="Appearance"/>
        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
            Public ReadOnly Property HasMaskLiteralsAppearance() As Boolean
            Get
                Return Not Me._maskLiteralsAppearanceHolder Is Nothing AndAlso Me._maskLiteralsAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the properies of the object have been set to values different than their defaults.
        ''' </summary>
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">used by the property browser to determine the property display in the property browser/grid.</p>
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeMaskLiteralsAppearance() As Boolean
            Return Me.HasMaskLiteralsAppearance AndAlso Me._maskLiteralsAppearanceHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Removes the Appearance object from the control
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMaskLiteralsAppearance()
            If Me.HasMaskLiteralsAppearance Then
                Me._maskLiteralsAppearanceHolder.Reset()
                Me.ControlUIElement.Invalidate()
                Me.NotifyPropChange(PropertyIds.MaskLiteralsAppearance)
                Me.SetIdealHeight()
            End If
        End Sub

        ''' <summary>
        ''' Provides access to the (<see cref="AppearanceBase"/>) properties for determining how the prompt characters will be displayed (in the unentered locations).
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
            LocalizedDescription("LD_UltraMaskedEdit_P_PromptCharacterAppearance"), _
            LocalizedCategory("LC_Appearance")> _
        Public Property PromptCharacterAppearance() As AppearanceBase

            Get
                If Me._promptCharacterAppearanceHolder Is Nothing Then
                    Me._promptCharacterAppearanceHolder = New AppearanceHolder

                    AddHandler Me._promptCharacterAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me._promptCharacterAppearanceHolder.Collection = Me.Appearances
                Return Me._promptCharacterAppearanceHolder.Appearance
            End Get

            Set(ByVal Value As AppearanceBase)
                If Me._promptCharacterAppearanceHolder Is Nothing OrElse _
                    Not Me._promptCharacterAppearanceHolder.HasAppearance OrElse _
                    Value IsNot Me._promptCharacterAppearanceHolder.Appearance Then

                    If Me._promptCharacterAppearanceHolder Is Nothing Then
                        Me._promptCharacterAppearanceHolder = New AppearanceHolder
                        AddHandler Me._promptCharacterAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me._promptCharacterAppearanceHolder.Collection = Me.Appearances
                    Me._promptCharacterAppearanceHolder.Appearance = Value

                    Me.NotifyPropChange(PropertyIds.PromptCharacterAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Determines whether or not the control contains a reference to an  <see cref="AppearanceBase"/> instance.
        ''' </summary>
        ''' <seealso cref="Appearance"/>
        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
            Public ReadOnly Property HasPromptCharacterAppearance() As Boolean
            Get
                Return Not Me._promptCharacterAppearanceHolder Is Nothing AndAlso Me._promptCharacterAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the properies of the object have been set to values different than their defaults.
        ''' </summary>
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">used by the property browser to determine the property display in the property browser/grid.</p>
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
            Public Function ShouldSerializePromptCharacterAppearance() As Boolean
            Return Me.HasPromptCharacterAppearance AndAlso Me._promptCharacterAppearanceHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Removes the <see cref="PromptCharacterAppearance"/> ojbect from the control
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
            Public Sub ResetPromptCharacterAppearance()
            If Me.HasPromptCharacterAppearance Then
                Me._promptCharacterAppearanceHolder.Reset()
                Me.ControlUIElement.Invalidate()
                Me.NotifyPropChange(PropertyIds.PromptCharacterAppearance)
                Me.SetIdealHeight()
            End If
        End Sub

        ''' <summary>
        ''' Determines whether or not the control contains a reference to an  <see cref="AppearanceBase"/> instance.
        ''' </summary>
        ''' <seealso cref="Appearance"/>
        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
            Public ReadOnly Property HasAppearance() As Boolean
            Get
                Return Not Me._appearanceHolder Is Nothing AndAlso Me._appearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the properies of the object have been set to values different than their defaults.
        ''' </summary>
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">used by the property browser to determine the property display in the property browser/grid.</p>
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
            Public Function ShouldSerializeAppearance() As Boolean
            Return Me.HasAppearance AndAlso Me._appearanceHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Removes the Appearance object from the control
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
            Public Sub ResetAppearance()
            If Me.HasAppearance Then
                Me._appearanceHolder.Reset()
                Me.ControlUIElement.Invalidate()
                Me.NotifyPropChange(PropertyIds.Appearance)
                Me.SetIdealHeight()
            End If
        End Sub

        ''' <summary>
        ''' Returns true if the properies of the object have been set to values different than their defaults.
        ''' </summary>
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">Resets the properties of the object back to the default/initial values.</p>
        ''' </remarks>
        ''' <seealso cref="ShouldSerialize"/>
        Public Shadows Function ShouldSerialize() As Boolean
            Return Me.ShouldSerializeAppearance _
                OrElse Me.ShouldSerializeMaskLiteralsAppearance _
                OrElse Me.ShouldSerializePromptCharacterAppearance _
                OrElse Me.ShouldSerializeBorderStyle _
                OrElse Me.ShouldSerializeClipMode _
                OrElse Me.ShouldSerializeDataMode _
                OrElse Me.ShouldSerializeDisplayMode _
                OrElse Me.ShouldSerializeEditAs _
                OrElse Me.ShouldSerializePadChar _
                OrElse Me.ShouldSerializePromptChar _
                OrElse Me.ShouldSerializePromptChar _
                OrElse Me.ShouldSerializeSelectedTextBackColor _
                OrElse Me.ShouldSerializeSelectedTextForeColor
        End Function

        ''' <summary>
        ''' Resets all of the properties of the embeddable editor back to their default values. 
        ''' </summary>
        ''' <seealso cref="ShouldSerialize"/>
        Public Shadows Sub Reset()

            ' Reset the object
            '
            Me.ResetAppearance()
            ' Apart from the appearance and selected-text resets, these write fields directly. No
            ' validation, redraw, MaskChanged or property-change notification happens for them.
            Me.ResetMaskLiteralsAppearance()
            Me.ResetPromptCharacterAppearance()
            Me.ResetBorderStyle()
            Me.ResetClipMode()
            Me.ResetDataMode()
            Me.ResetDisplayMode()
            Me.ResetEditAs()
            Me.ResetInputMask()
            Me.ResetPadChar()
            Me.ResetPromptChar()
            Me.ResetSelectedTextBackColor()
            Me.ResetSelectedTextForeColor()
        End Sub

        ''' <summary>
        ''' Returns the resolved appearance 
        ''' </summary>
        ''' <param name="appData">Structure that contains the resolved appearance</param>
        ''' <param name="requestedProps">Flags which are used to request appearance properties</param>
        ''' <remarks>Returns the resolved appearance. If an element has an initial resolved appearance from the theme, it will merge this appearance with the existing appdata.</remarks>
        Public Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' we need to merge in our appearance object since
            ' it will fill in any appearance properties this
            ' element may need
            '
            If Me.HasAppearance Then

                Me.Appearance.MergeData(appData, requestedProps)

                If requestedProps = 0 Then
                    Return
                End If
            End If

            ' if none of the base substance properties were requested
            ' we are done
            '
            If requestedProps = 0 Then
                Return
            End If

            ' Make sure the properties were not already set in the 
            ' embeddable element's appdata passed in.
            '
            If 0 <> (requestedProps And AppearancePropFlags.ForeColor) AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appData.ForeColor = Me.ForeColor
                ' Xor with (flag And requested) clears the bit only if it is set. For example,
                ' ForeColor Or BackColor becomes BackColor.
                requestedProps = requestedProps Xor (AppearancePropFlags.ForeColor And requestedProps)
            End If

            If 0 <> (requestedProps And AppearancePropFlags.BackColor) AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then

                ' Use the system control color when the control is disabled or read-only.
                '
                If (Not Me.ReadOnly AndAlso Not Me.Enabled) OrElse Me.ReadOnly Then
                    appData.BackColor = SystemColors.Control
                Else
                    appData.BackColor = Me.BackColor
                End If

                requestedProps = requestedProps Xor (AppearancePropFlags.BackColor And requestedProps)
            End If

            If 0 <> (requestedProps And AppearancePropFlags.BackColorDisabled) AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColorDisabled) Then
                appData.BackColorDisabled = SystemColors.Control
                requestedProps = requestedProps Xor (AppearancePropFlags.BackColorDisabled And requestedProps)
            End If

            If 0 <> (requestedProps And AppearancePropFlags.BorderColor) AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                appData.BorderColor = SystemColors.WindowFrame
                requestedProps = requestedProps Xor (AppearancePropFlags.BorderColor And requestedProps)
            End If

            If 0 <> (requestedProps And AppearancePropFlags.BorderColor3DBase) AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) Then
                appData.BorderColor3DBase = SystemColors.Control
                requestedProps = requestedProps Xor (AppearancePropFlags.BorderColor3DBase And requestedProps)
            End If

            ' Filled only while AlphaLevel is still 0. 255 is fully opaque.
            If 0 <> (requestedProps And AppearancePropFlags.AlphaLevel) AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.AlphaLevel) AndAlso appData.AlphaLevel = 0 Then
                appData.AlphaLevel = CType(255, Short)
                ' The flag is known to be set here, so a plain Xor clears it.
                requestedProps = requestedProps Xor AppearancePropFlags.AlphaLevel
            End If

            If 0 <> (requestedProps And AppearancePropFlags.ImageHAlign) AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) Then
                appData.ImageHAlign = HAlign.Left
                requestedProps = requestedProps Xor AppearancePropFlags.ImageHAlign
            End If

            If 0 <> (requestedProps And AppearancePropFlags.ImageVAlign) AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign) Then
                appData.ImageVAlign = VAlign.Middle
                requestedProps = requestedProps Xor AppearancePropFlags.ImageVAlign
            End If

            If 0 <> (requestedProps And AppearancePropFlags.TextHAlign) AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
                appData.TextHAlign = HAlign.Left
                requestedProps = requestedProps Xor AppearancePropFlags.TextHAlign
            End If

            If 0 <> (requestedProps And AppearancePropFlags.TextVAlign) AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                appData.TextVAlign = VAlign.Middle
                requestedProps = requestedProps Xor AppearancePropFlags.TextVAlign
            End If

            If 0 <> (requestedProps And AppearancePropFlags.ImageBackgroundStyle) AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageBackgroundStyle) Then
                appData.ImageBackgroundStyle = ImageBackgroundStyle.Centered
                requestedProps = requestedProps Xor AppearancePropFlags.ImageBackgroundStyle
            End If


        End Sub

        ''' <summary>
        ''' Gets or sets a value that controls the display of spin button. 
        ''' </summary>
        <LocalizedDescription("LD_UltraMaskedEdit_P_SpinButtonDisplayStyle"), _
        LocalizedCategory("LC_Appearance")> _
        Public Property SpinButtonDisplayStyle() As SpinButtonDisplayStyle
            Get
                Return Me.MaskEditor.SpinButtonDisplayStyle
            End Get
            Set(ByVal Value As SpinButtonDisplayStyle)
                ' Written to the internal editor, and to the clone only if it exists. The
                ' notification is raised even when the value is unchanged.
                Me.MaskEditor.SpinButtonDisplayStyle = Value

                If Not Me._externalEditor Is Nothing Then
                    CType(Me.Editor, EditorWithMask).SpinButtonDisplayStyle = Value
                End If

                If Not Me.UIElement Is Nothing Then
                    Me.UIElement.DirtyChildElements()
                End If

                Me.NotifyPropChange(PropertyIds.SpinButtonDisplayStyle)
            End Set
        End Property

        ''' <summary>
        ''' Specifies the style of button element in the spin button area.
        ''' </summary>
        <LocalizedDescription("LD_UltraMaskedEdit_P_SpinButtonStyle"), _
         LocalizedCategory("LC_Appearance")> _
            Public Property SpinButtonStyle() As UIElementButtonStyle
            Get
                Return Me._spinButtonStyle
            End Get
            Set(ByVal Value As UIElementButtonStyle)
                If Me._spinButtonStyle <> Value Then
                    Me._spinButtonStyle = Value

                    If Not Me.UIElement Is Nothing Then
                        Me.UIElement.DirtyChildElements()
                    End If

                    Me.NotifyPropChange(PropertyIds.SpinButtonStyle)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the properies of the object have been set to values different than their defaults.
        ''' </summary>
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">used by the property browser to determine the property display in the property browser/grid.</p>
        ''' </remarks>
        Public Function ShouldSerializeSpinButtonStyle() As Boolean
            Return UIElementButtonStyle.Button <> Me.SpinButtonStyle
        End Function

        ''' <summary>
        ''' Resets the <see cref="SpinButtonStyle"/> property back to its initial value
        ''' </summary>
        Public Sub ResetSpinButtonStyle()
            Me.SpinButtonStyle = UIElementButtonStyle.Button
        End Sub

        ''' <summary>
        ''' Returns true if the properies of the object have been set to values different than their defaults.
        ''' </summary>
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">used by the property browser to determine the property display in the property browser/grid.</p>
        ''' </remarks>
        Public Function ShouldSerializeSpinButtonDisplayStyle() As Boolean
            Return Infragistics.Win.SpinButtonDisplayStyle.None <> Me.SpinButtonDisplayStyle
        End Function

        ''' <summary>
        ''' Resets the <see cref="SpinButtonDisplayStyle"/> property back to its initial value
        ''' </summary>
        Public Sub ResetSpinButtonDisplayStyle()
            Me.SpinButtonDisplayStyle = Infragistics.Win.SpinButtonDisplayStyle.None
        End Sub

        ''' <summary>
        ''' Gets or sets whether or not the value can wrap when it reaches its minimum or maximum. 
        ''' </summary>
        ''' <seealso cref="UltraMaskedEdit.MinValue"/>
        ''' <seealso cref="UltraMaskedEdit.MaxValue"/>
        <LocalizedCategory("LC_Behavior"), _
        DefaultValue(False), _
        LocalizedDescription("LD_UltraMaskedEdit_P_SpinWrap")> _
        Public Property SpinWrap() As Boolean
            Get
                Return Me.MaskEditor.SpinWrap
            End Get
            Set(ByVal Value As Boolean)
                ' The change test reads the internal editor, which holds the value.
                If Value <> Me.MaskEditor.SpinWrap Then
                    Me.MaskEditor.SpinWrap = Value

                    If Not Me._externalEditor Is Nothing Then
                        CType(Me.Editor, EditorWithMask).SpinWrap = Value
                    End If

                    Me.NotifyPropChange(PropertyIds.SpinWrap)
                End If
            End Set
        End Property

#End Region ' Appearance

        ''' <summary>
        ''' Applies formatting to the control and includes a border
        ''' </summary>
        ''' <seealso cref="UIElementBorderStyle"/>
        <LocalizedDescription("LD_UltraMaskedEdit_P_DisplayStyle"), _
        LocalizedCategory("LC_Appearance")> _
        Public Property DisplayStyle() As EmbeddableElementDisplayStyle
            Get
                Return Me._displayStyle
            End Get
            Set(ByVal Value As EmbeddableElementDisplayStyle)

                If Value <> Me._displayStyle Then
                    Me._displayStyle = Value

                    ' update the idealHeight and dirty child elements
                    '
                    If Not Me.UIElement Is Nothing Then
                        Me.SetIdealHeight()
                        Me.UIElement.DirtyChildElements()
                    End If

                    Me.NotifyPropChange(PropertyIds.DisplayStyle)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the properies of the object have been set to values different than their defaults.
        ''' </summary>
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">used by the property browser to determine the property display in the property browser/grid.</p>
        ''' </remarks>
        Public Function ShouldSerializeDisplayStyle() As Boolean
            Return EmbeddableElementDisplayStyle.Standard <> Me._displayStyle
        End Function

        ''' <summary>
        ''' Resets the <see cref="DisplayStyle"/> property back to its initial value
        ''' </summary>
        Public Sub ResetDisplayStyle()
            Me.DisplayStyle = EmbeddableElementDisplayStyle.Standard
        End Sub

        ''' <summary>
        ''' Gets or sets the border style of the control. 
        ''' </summary>
        ''' <seealso cref="UIElementBorderStyle"/>
        <LocalizedDescription("LD_UltraMaskedEdit_P_BorderStyle"), _
        LocalizedCategory("LC_Appearance")> _
        Public Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me._borderStyle
            End Get
            Set(ByVal Value As UIElementBorderStyle)
                ' Undefined enum values are rejected before the change test.
                If Not System.Enum.IsDefined(GetType(UIElementBorderStyle), Value) Then
                    Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LER_Exception_28"), CType(Value, Integer), GetType(UIElementBorderStyle))
                End If

                If Value <> Me._borderStyle Then
                    Me._borderStyle = Value
                    Me.SetIdealHeight()

                    If Not Me.UIElement Is Nothing Then
                        Me.UIElement.DirtyChildElements()
                    End If

                    Me.NotifyPropChange(PropertyIds.BorderStyle)
                End If

            End Set
        End Property

        ''' <summary>
        ''' With themes active and a themed alpha other than Transparent, the border is always
        ''' Solid. Otherwise Default maps to Inset.
        ''' </summary>
        Friend ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
            Get

                If (Me.ThemesBeingUsed _
                    AndAlso Me.Appearance.ThemedElementAlpha <> Infragistics.Win.Alpha.Transparent _
                    ) Then
                    Return UIElementBorderStyle.Solid
                ElseIf UIElementBorderStyle.Default = Me.BorderStyle Then
                    Return UIElementBorderStyle.Inset
                Else
                    Return Me.BorderStyle
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the <see cref="BorderStyle"/> property is not the default.
        ''' </summary>
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">used by the property browser to determine the property display in the property browser/grid.</p>
        ''' </remarks>
        Public Function ShouldSerializeBorderStyle() As Boolean
            Return UIElementBorderStyle.Default <> Me._borderStyle
        End Function

        ''' <summary>
        ''' Resets the <see cref="BorderStyle"/> property back to its initial value
        ''' </summary>
        Public Sub ResetBorderStyle()
            ' Writes the field only, with no height update, redraw or notification.
            Me._borderStyle = UIElementBorderStyle.Default
        End Sub

#Region "EditAs"

        ''' <summary>
        ''' Gets or sets the type of data to edit
        ''' </summary>
        ''' <seealso cref="EditAsType"/>
        <LocalizedCategory("LC_Mask related"), _
            LocalizedDescription("LD_UltraMaskedEdit_P_EditAs")> _
        Public Property EditAs() As EditAsType

            Get
                Return Me._editAs
            End Get

            Set(ByVal Value As EditAsType)

                If Not System.Enum.IsDefined(GetType(EditAsType), Value) Then
                    Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LER_Exception_27"), CType(Value, Integer), GetType(EditAsType))
                End If

                If Value <> Me._editAs Then

                    ' A specific kind must accept the current non-empty mask. AutoSense and
                    ' UseSpecifiedMask accept any mask.
                    If EditAsType.UseSpecifiedMask <> Value _
                        AndAlso Value <> EditAsType.AutoSense _
                        AndAlso Me.InputMask IsNot Nothing _
                        AndAlso Not String.Empty.Equals(Me.InputMask) _
                        AndAlso Not Me.IsMaskValidForEditAsType(Value, Me.InputMask) Then

                        Throw New ArgumentException(SR.GetString("LER_ArgumentException1", Value, Me.InputMask))
                    End If

                    Me._editAs = Value

                    Me.UIElement.DirtyChildElements()

                    ' The resolved mask can change with the kind even without an InputMask, for
                    ' example to the culture's date mask. So MaskChanged is raised on every kind
                    ' change.
                    Dim e As New MaskChangedEventArgs(Me.ResolvedInputMask)
                    Me.OnMaskChanged(e)

                    Me.NotifyPropChange(PropertyIds.EditAs)

                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the global EventManager object that can be used to disable events.
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property EventManager() As Infragistics.Win.UltraWinMaskedEdit.EventManager
            Get
                If Me._eventManager Is Nothing Then
                    Me._eventManager = New Infragistics.Win.UltraWinMaskedEdit.EventManager(Me)
                End If

                Return Me._eventManager
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the properies of the object have been set to values different than their defaults.
        ''' </summary>
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">used by the property browser to determine the property display in the property browser/grid.</p>
        ''' </remarks>
        Public Function ShouldSerializeEditAs() As Boolean
            Return EditAsType.AutoSense <> Me._editAs
        End Function

        ''' <summary>
        ''' Resets the <see cref="EditAs"/> property back to its initial value
        ''' </summary>
        Public Sub ResetEditAs()
            Me._editAs = EditAsType.AutoSense
        End Sub

#End Region ' EditAs

#Region "InputMask"

        ''' <summary>
        ''' This property returns or sets a string that consists of Mask characters, special tokens or literals which 
        ''' define both what can be entered by the user and the format of what is displayed during data entry and formatting.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">An input mask consists of characters from the following:</p>
        ''' <list type="bullet">
        ''' <item>literals (like punctuation marks that separate ssn or telephone number segments)</item>
        ''' <item>special tokens (that denote the type of characters that can be typed at the current location)</item>
        ''' <item>mask characters (determine the input character supplied can have one of the supported 'forms')</item>
        ''' </list>
        ''' <p class="body">See <see cref="Infragistics.Win.UltraWinMaskedEdit"/> for a more detailed 
        ''' discussion of input masks and their composition.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Mask related"), _
        LocalizedDescription("LD_UltraMaskedEdit_P_InputMask"), _
        RefreshProperties(RefreshProperties.All), _
        Editor(GetType(Infragistics.Win.UltraWinMaskedEdit.MaskUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        TypeConverter(GetType(Infragistics.Win.UltraWinMaskedEdit.MaskTypeConverter))> _
        Public Property InputMask() As String

            Get
                Return Me._inputMask
            End Get

            Set(ByVal Value As String)

                ' String.Equals treats Nothing and an empty string as different, so switching
                ' between them counts as a change.
                If Not String.Equals(Value, Me._inputMask) Then

                    ' Checked against the current EditAs before storing. The field keeps its old
                    ' value when this throws.
                    If Value IsNot Nothing AndAlso _
                        Not String.Empty.Equals(Value) AndAlso _
                        EditAsType.UseSpecifiedMask <> Me.EditAs AndAlso _
                        EditAsType.AutoSense <> Me.EditAs AndAlso _
                        Not Me.IsMaskValidForEditAsType(Me.EditAs, Value) Then

                        Throw New ArgumentException(SR.GetString("LER_ArgumentException2", Value, Me.EditAs))
                    End If

                    Me._inputMask = Value

                    ' A non-empty mask set in AutoSense switches EditAs to UseSpecifiedMask by
                    ' writing the field. No revalidation runs, and the only MaskChanged raised is
                    ' this setter's own.
                    If Me._inputMask IsNot Nothing _
                        AndAlso Not String.Empty.Equals(Me._inputMask) _
                        AndAlso EditAsType.AutoSense = Me._editAs Then

                        Me._editAs = EditAsType.UseSpecifiedMask

                        Me.NotifyPropChange(PropertyIds.EditAs)
                    End If

                    If Not Me.UIElement Is Nothing Then
                        Me.UIElement.DirtyChildElements()
                        ' Forces the elements to be rebuilt now, so the new mask is parsed before
                        ' MaskChanged handlers run.
                        Me.UIElement.VerifyChildElements(True)
                    End If

                    Dim e As New MaskChangedEventArgs(Me.ResolvedInputMask)
                    Me.OnMaskChanged(e)

                    Me.NotifyPropChange(PropertyIds.InputMask)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the properies of the object have been set to values different than their defaults.
        ''' </summary>
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">used by the property browser to determine the property display in the property browser/grid.</p>
        ''' </remarks>
        Public Function ShouldSerializeInputMask() As Boolean
            ' Nothing and an empty string both mean no mask.
            Return Me.InputMask IsNot Nothing AndAlso Not String.Empty.Equals(Me._inputMask)
        End Function

        ''' <summary>
        ''' Resets the <see cref="InputMask"/> property back to its initial value
        ''' </summary>
        Public Sub ResetInputMask()
            Me._inputMask = Nothing
        End Sub

#End Region ' InputMask

        ''' <summary>
        ''' Specifes the culture info
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property CultureInfo() As System.Globalization.CultureInfo
            Get
                ' With no culture set, the current culture is read on each access, so the derived
                ' date and time masks follow it. Setting Nothing returns to that behaviour.
                If Me._cultureInfo Is Nothing Then
                    Return System.Globalization.CultureInfo.CurrentCulture
                End If

                Return Me._cultureInfo
            End Get
            Set(ByVal Value As System.Globalization.CultureInfo)
                ' Compared by reference.
                If Value IsNot Me._cultureInfo Then
                    Me._cultureInfo = Value

                    ' invalidate the elements associated with this editor, the verification will create
                    ' new elements if necessary with the new CultureInfo
                    '
                    Me.UIElement.DirtyChildElements()
                End If
            End Set
        End Property

#Region "Value, GetText, IsTextModified and origData"

        ''' <summary>
        ''' Returns the text in the editor based based on the specified mark mode in effect.
        ''' </summary>
        ''' <param name="maskMode">A value indicating how to return the text.</param>
        ''' <returns>The text in the editor based method in effect.</returns>
        ''' <remarks>
        ''' <p class="body">Prompt characters will be represented by a space character.</p>
        ''' <p class="body">Literal characters read as shown in the mask specified.</p>
        ''' <p class="body">Special characters are represented by either a space or 0, depending on the mask specified.</p>
        ''' </remarks>
        ''' <seealso cref="MaskMode"/>
        ''' <seealso cref="InputMask"/>
        Public Function GetText(ByVal maskMode As MaskMode) As String
            Return Me.MaskEditor.GetText(maskMode)
        End Function

        Friend ReadOnly Property IsTextModified() As Boolean
            Get
                Return Me.textModifiedFlag
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the text associated with the control.
        ''' </summary>
        Public Overrides Property Text() As String
            Get
                ' If the text hasn't been modified then use the original text 
                ' (which was set from setting Text or Value property).
                '
                If (Not Me.IsTextModified) AndAlso Not Me.origText Is Nothing Then
                    Return Me.origText
                End If

                Try
                    ' this GetText is masked based
                    '
                    Return Me.GetText(Me.DataMode)
                Catch
                    ' When the editor cannot produce text, the last assigned text is returned,
                    ' otherwise an empty string.
                    If Not Me.origText Is Nothing Then
                        Return Me.origText
                    End If
                End Try
                Return ""
            End Get
            Set(ByVal Value As String)

                Try
                    ' origText is stored before SetText, and SetText failures are swallowed. Text
                    ' the mask rejects is therefore still returned by the getter until the user
                    ' edits.
                    Me.origText = Value
                    ' With origData cleared, Value reads from the editor instead of returning an
                    ' earlier assignment.
                    Me.origData = Nothing
                    Me.textModifiedFlag = False
                    Me.selectAllInGotFocus = True
                    Me.MaskEditor.SetText(Value)
                Catch
                End Try
            End Set
        End Property

        Friend Shared Function AddSlashes(ByVal str As String) As String

            ' Every character gets a leading backslash, so the result is twice the input length.
            ' "ab" becomes "\a\b". The capacity is only the builder's starting size.
            Dim sb As New System.Text.StringBuilder(1 + str.Length)

            Dim len As Integer = str.Length
            For i As Integer = 0 To len - 1
                sb.Append("\"c)
                sb.Append(str.Chars(i))
            Next i

            Return sb.ToString()
        End Function

        ''' <summary>
        ''' An explicit InputMask always wins. Without one the mask is derived from EditAs and the
        ''' culture, and for kinds other than Date, Time, DateTime and UseSpecifiedMask it stays
        ''' Nothing or empty.
        ''' </summary>
        Friend ReadOnly Property ResolvedInputMask() As String
            Get
                Dim mask As String = Me.InputMask

                If mask Is Nothing OrElse mask.Length = 0 Then

                    If EditAsType.UseSpecifiedMask = Me.EditAs _
                        AndAlso Not Me.origData Is Nothing Then
                        ' Each character of the data is escaped so that the whole value becomes
                        ' literal text. For example, data "12-A" gives the mask "\1\2\-\A".
                        mask = AddSlashes(origData.ToString())
                    End If

                    ' AutoSense uses the kind sensed at the last Value assignment. Until something
                    ' has been sensed, the kind stays AutoSense and no mask is derived.
                    Dim resolvedType As EditAsType = Me.EditAs

                    If EditAsType.AutoSense = Me.EditAs AndAlso _
                        EditAsType.AutoSense <> Me.cachedAutoSensedType Then
                        resolvedType = Me.cachedAutoSensedType
                    End If

                    If EditAsType.Date = resolvedType Then
                        mask = Me.MaskEditor.CalcDefaultDateMask(Me.CultureInfo)
                    ElseIf EditAsType.Time = resolvedType Then
                        mask = Me.MaskEditor.CalcDefaultTimeMask(Me.CultureInfo)
                    ElseIf EditAsType.DateTime = resolvedType Then
                        ' DateTime joins the culture's date mask and time mask with one space.
                        mask = Me.MaskEditor.CalcDefaultDateMask(Me.CultureInfo) + " " + Me.MaskEditor.CalcDefaultTimeMask(Me.CultureInfo)
                    End If
                End If

                Return mask
            End Get
        End Property

        ''' <summary>
        ''' Answers False for AutoSense and UseSpecifiedMask, which have no fixed data type. The
        ''' EditAs and InputMask setters test for those two kinds first, so a False from them means
        ''' the mask does not fit the type.
        ''' </summary>
        Friend Function IsMaskValidForEditAsType(ByVal editAsKind As EditAsType, ByVal mask As String) As Boolean

            If EditAsType.AutoSense = editAsKind OrElse EditAsType.UseSpecifiedMask = editAsKind Then
                Return False
            End If

            Dim dataType As System.Type = Me.GetDataTypeFor(editAsKind)
            Return EditorWithMask.IsMaskValidForDataType(dataType, mask, Me.CultureInfo)

        End Function

        ''' <summary>
        ''' Maps a value's runtime type to an edit kind. It returns False for Nothing and for any
        ''' type not listed, such as Single, Char or Boolean, and leaves sensedType at
        ''' UseSpecifiedMask.
        ''' </summary>
        Friend Function AutoSense(ByVal data As Object, ByRef sensedType As EditAsType) As Boolean
            ' default the editAs
            '
            sensedType = EditAsType.UseSpecifiedMask

            ' test for autosense for the appriopriate types
            '
            If data Is Nothing Then
                Return False

            ElseIf TypeOf data Is DateTime Then
                sensedType = EditAsType.Date

                Dim dateVal As DateTime = CType(data, DateTime)

                ' Any time of day other than midnight needs the time part, so the value senses as
                ' DateTime. Midnight gives Date.
                If dateVal.Date <> dateVal Then
                    sensedType = EditAsType.DateTime
                End If

            ElseIf TypeOf data Is Int16 OrElse TypeOf data Is UInt16 Then
                ' Integer types up to 32 bits, signed or unsigned, sense as Integer. The 64-bit
                ' types sense as Long.
                sensedType = EditAsType.Integer

            ElseIf TypeOf data Is Int32 OrElse TypeOf data Is UInt32 Then
                sensedType = EditAsType.Integer

            ElseIf TypeOf data Is Int64 OrElse TypeOf data Is UInt64 Then
                sensedType = EditAsType.Long

            ElseIf TypeOf data Is Byte OrElse TypeOf data Is SByte Then
                sensedType = EditAsType.Integer

            ElseIf TypeOf data Is [Decimal] Then
                sensedType = EditAsType.Currency

            ElseIf TypeOf data Is [String] Then
                sensedType = EditAsType.String

            ElseIf TypeOf data Is Double Then
                sensedType = EditAsType.Double

            Else
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Returns the assigned value as is, without the conversion done in GetOriginalValue.
        ''' </summary>
        Friend Function GetValue() As Object

            Return origData
        End Function

        ''' <summary>
        ''' Returns the assigned value converted to the current data type. For example, an Integer 5
        ''' read while EditAs is Double gives 5.0. If the conversion throws or yields Nothing, the
        ''' value comes back unconverted.
        ''' </summary>
        Friend Function GetOriginalValue() As Object

            If Not Me.origData Is Nothing Then
                Dim dataType As System.Type = Me.GetDataType()

                If Me.origData.GetType IsNot dataType Then
                    Try
                        Dim convertedValue As Object = System.Convert.ChangeType(Me.origData, dataType)

                        If Not convertedValue Is Nothing Then
                            Return convertedValue
                        End If
                    Catch
                        ' If the conversion fails, fall back to the original data.
                    End Try
                End If
            End If

            Return Me.origData
        End Function

        ''' <summary>
        ''' Date and time kinds take the culture's masks directly. Other kinds ask the editor for
        ''' the default mask of the mapped type.
        ''' </summary>
        Friend Function GetMaskForEditAsType(ByVal editAsKind As EditAsType) As String
            Dim mask As String = Nothing
            If EditAsType.Date = editAsKind Then
                mask = Me.MaskEditor.CalcDefaultDateMask(Me.CultureInfo)
            ElseIf EditAsType.Time = editAsKind Then
                mask = Me.MaskEditor.CalcDefaultTimeMask(Me.CultureInfo)
            ElseIf EditAsType.DateTime = editAsKind Then
                mask = Me.MaskEditor.CalcDefaultDateMask(Me.CultureInfo) + " " + Me.MaskEditor.CalcDefaultTimeMask(Me.CultureInfo)
            Else
                Dim dataType As System.Type = Me.GetDataTypeFor(editAsKind)
                mask = Me.MaskEditor.GetMaskForType(dataType, Me.CultureInfo)
            End If

            Return mask

        End Function
        ''' <summary>
        ''' Date, Time and DateTime all edit a DateTime. Returns Nothing for AutoSense and
        ''' UseSpecifiedMask.
        ''' </summary>
        Private Function GetDataTypeFor(ByVal editAsKind As EditAsType) As System.Type
            Select Case editAsKind
                Case EditAsType.Currency
                    Return GetType([Decimal])

                Case EditAsType.Date, EditAsType.Time, EditAsType.DateTime
                    Return GetType(DateTime)

                Case EditAsType.[Double]
                    Return GetType([Double])

                Case EditAsType.Integer
                    Return GetType(Int32)

                Case EditAsType.[String]
                    Return GetType([String])

                Case EditAsType.Long
                    Return GetType(Int64)

            End Select

            Return Nothing
        End Function


        ''' <summary>
        ''' UseSpecifiedMask always edits text. In AutoSense, the runtime type from the last sensed
        ''' Value wins. Otherwise origData is sensed now, with String as the fallback.
        ''' </summary>
        Friend Function GetDataType() As System.Type
            If EditAsType.UseSpecifiedMask = Me.EditAs Then
                Return GetType([String])
            ElseIf EditAsType.AutoSense = Me.EditAs Then
                If (Not Me.currentDataType Is Nothing) Then
                    Return Me.currentDataType
                End If

                Dim sensedType As EditAsType

                If Me.AutoSense(origData, sensedType) Then
                    Return GetDataTypeFor(sensedType)
                Else
                    Return GetType([String])
                End If
            End If

            Return Me.GetDataTypeFor(Me.EditAs)

        End Function

        ''' <summary>
        ''' Gets or sets the data value associated with the control.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), BindableAttribute(True)> _
        Public Property Value() As Object
            Get

                ' Until the user edits, the exact object assigned is returned, not a value parsed
                ' back from the masked text.
                If Not Me.IsTextModified AndAlso Not Me.origData Is Nothing Then
                    Return Me.origData
                End If

                Dim ret As Object = Nothing

                Try
                    Return Me.MaskEditor.Value
                Catch
                    ' When the editor cannot produce a value, fall back to the assigned value
                    ' converted to the current data type. Use DBNull when nothing was assigned.
                    ret = Me.GetOriginalValue()

                    If ret Is Nothing Then
                        ret = System.DBNull.Value
                    End If

                    Return ret
                End Try

            End Get
            Set(ByVal Value As Object)

                ' Assigning Value clears the modified flag and re-arms select-all for the next
                ' Enter. An earlier assigned Text is left in origText.
                Me.origData = Value
                Me.textModifiedFlag = False
                Me.selectAllInGotFocus = True
                Me.MaskEditor.Value = Value

                Dim sensedType As EditAsType
                ' This applies only in AutoSense. A Nothing or unsupported value raises no event
                ' and leaves currentDataType and cachedAutoSensedType as they were.
                If EditAsType.AutoSense = Me.EditAs _
                    AndAlso Me.AutoSense(Me.origData, sensedType) Then

                    ' The runtime type is kept rather than the sensed kind's type. An Int16 value
                    ' senses as Integer, but GetDataType then reports Int16.
                    Me.currentDataType = Me.origData.GetType()
                    Me.cachedAutoSensedType = sensedType
                    Dim mask As String = Nothing

                    If sensedType <> EditAsType.DateTime Then
                        mask = Me.MaskEditor.GetMaskForType(Me.currentDataType, Me.CultureInfo)
                    End If

                    If (mask Is Nothing OrElse mask.Length <= 0) Then
                        mask = Me.GetMaskForEditAsType(sensedType)
                    End If

                    ' The event carries the runtime type, the sensed kind, and the mask for the
                    ' runtime type, or the one GetMaskForEditAsType gives for that kind.
                    Dim e As New DataTypeChangedEventArgs(Me.currentDataType, sensedType, mask)
                    Me.OnDataTypeChanged(e)
                End If
            End Set
        End Property

#End Region ' Value, GetText, IsTextModified and origData

#Region "Nullable"

        ''' <summary>
        ''' Specified whether the value can be set to null by deleting all the input value. 
        ''' </summary>
        <LocalizedDescription("LDR_Nullable"), _
        LocalizedCategory("LC_Behavior")> _
        Public Property Nullable() As Boolean
            Get
                Return Me._nullable
            End Get
            Set(ByVal Value As Boolean)
                If Value <> Me._nullable Then
                    Me._nullable = Value
                    Me.NotifyPropChange(PropertyIds.Nullable)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the properies of the object have been set to values different than their defaults.
        ''' </summary>
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">used by the property browser to determine the property display in the property browser/grid.</p>
        ''' </remarks>
        Protected Function ShouldSerializeNullable() As Boolean

            Return Not Me._nullable
        End Function

        ''' <summary>
        ''' Resets the <see cref="Nullable"/> property back to its initial value
        ''' </summary>
        Public Sub ResetNullable()
            Me._nullable = True
        End Sub

#End Region ' Nullable

#Region "NullText"

        ''' <summary>
        ''' Returns or sets the text to be displayed when there is no input value. 
        ''' </summary>
        <LocalizedDescription("LDR_NullText"), _
        LocalizedCategory("LC_Behavior")> _
        Public Property NullText() As String
            Get
                Return Me._nullText
            End Get
            Set(ByVal Value As String)
                If Not String.Equals(Me._nullText, Value) Then
                    Me._nullText = Value

                    If Not Me.UIElement Is Nothing Then
                        Me.UIElement.DirtyChildElements()
                    End If

                    Me.NotifyPropChange(PropertyIds.NullText)
                End If
            End Set
        End Property


#End Region ' NullText

        ''' <summary>
        ''' Gets or sets the character to be used as a place holder
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">'_' is used to mark unentered mask locations</p>
        ''' <p class="body">Default is '_'.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Mask related"), _
            LocalizedDescription("LD_UltraMaskedEdit_P_PromptChar")> _
        Public Property PromptChar() As Char
            Get
                Return Me._promptChar
            End Get
            Set(ByVal Value As Char)
                If Value <> Me._promptChar Then
                    ' NUL is mapped to a space rather than rejected.
                    If Value = ChrW(0) Then
                        Value = " "c
                    End If

                    ' Backspace, tab and the third listed control character cannot serve as the
                    ' prompt.
                    If (ChrW(8) & ChrW(9) & ChrW(19)).IndexOf(Value) >= 0 Then
                        Throw New Exception(SR.GetString("LE_V2_Exception_39"))
                    End If

                    Me._promptChar = Value
                    Me.UIElement.DirtyChildElements()
                    Me.NotifyPropChange(PropertyIds.PromptChar)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the <see cref="NullText"/> property is not the default.
        ''' </summary>
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">used by the property browser to determine the property display in the property browser/grid.</p>
        ''' </remarks>
        Public Function ShouldSerializeNullText() As Boolean
            Return Not (Me._nullText Is Nothing)
        End Function

        ''' <summary>
        ''' Resets the <see cref="NullText"/> property back to its initial value
        ''' </summary>
        Public Sub ResetNullText()
            Me.NullText = Nothing
        End Sub

        ''' <summary>
        ''' Returns true if the properies of the object have been set to values different than their defaults.
        ''' </summary>
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">used by the property browser to determine the property display in the property browser/grid.</p>
        ''' </remarks>
        Public Function ShouldSerializePromptChar() As Boolean
            Return Not ("_"c = Me._promptChar)
        End Function

        ''' <summary>
        ''' Resets the <see cref="PromptChar"/> property back to its initial value
        ''' </summary>
        Public Sub ResetPromptChar()
            Me._promptChar = "_"c
        End Sub

        ''' <summary>
        ''' Gets or sets the background color of selected text.
        ''' </summary>
        ''' <remarks>
        '''	<p class="note"><b>Note:</b>The default for this property is the system Highlight color.</p>
        ''' </remarks>
        ''' <seealso cref="UltraMaskedEdit.SelectedTextForeColor"/>
        <LocalizedCategory("LC_Appearance"), _
            LocalizedDescription("LD_UltraMaskedEdit_P_SelectedTextBackColor")> _
        Public Property SelectedTextBackColor() As Color
            Get
                Return Me.MaskEditor.SelectedTextBackColor
            End Get
            Set(ByVal Value As Color)
                Me.MaskEditor.SelectedTextBackColor = Value

                If Not Me._externalEditor Is Nothing Then
                    CType(Me.Editor, EditorWithMask).SelectedTextBackColor = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the <see cref="SelectedTextBackColor"/> property is not the default.
        ''' </summary>
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">used by the property browser to determine the property display in the property browser/grid.</p>
        ''' </remarks>
        Public Function ShouldSerializeSelectedTextBackColor() As Boolean
            Return System.Drawing.SystemColors.Highlight <> Me.SelectedTextBackColor
        End Function

        ''' <summary>
        ''' Resets the <see cref="SelectedTextBackColor"/> property back to its initial value
        ''' </summary>
        Public Sub ResetSelectedTextBackColor()
            Me.SelectedTextBackColor = System.Drawing.SystemColors.Highlight
        End Sub

        ''' <summary>
        ''' Gets or sets the foreground color of selected text.
        ''' </summary>
        ''' <remarks>
        '''	<p class="note"><b>Note:</b>The default for this property is the system HighlightText color.</p>
        ''' </remarks>
        ''' <seealso cref="UltraMaskedEdit.SelectedTextBackColor"/>
        <LocalizedCategory("LC_Appearance"), _
            LocalizedDescription("LD_UltraMaskedEdit_P_SelectedTextForeColor")> _
        Public Property SelectedTextForeColor() As Color
            Get
                Return Me.MaskEditor.SelectedTextForeColor
            End Get
            Set(ByVal Value As Color)
                Me.MaskEditor.SelectedTextForeColor = Value

                If Not Me._externalEditor Is Nothing Then
                    CType(Me.Editor, EditorWithMask).SelectedTextForeColor = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the <see cref="SelectedTextForeColor"/> property is not the default.
        ''' </summary>        
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">used by the property browser to determine the property display in the property browser/grid.</p>
        ''' </remarks>
        Public Function ShouldSerializeSelectedTextForeColor() As Boolean
            Return System.Drawing.SystemColors.HighlightText <> Me.SelectedTextForeColor
        End Function

        ''' <summary>
        ''' Resets the <see cref="SelectedTextForeColor"/> property back to it's initial value
        ''' </summary>
        Public Sub ResetSelectedTextForeColor()
            Me.SelectedTextForeColor = System.Drawing.SystemColors.HighlightText
        End Sub

        ''' <summary>
        ''' Gets or sets the character to be used to mark unused character positions
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Default is ' '.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Mask related"), _
        LocalizedDescription("LD_UltraMaskedEdit_P_PadChar"), _
        TypeConverter(GetType(CharTypeConverter))> _
        Public Property PadChar() As Char
            Get
                Return Me._padChar
            End Get
            Set(ByVal Value As Char)
                If Value <> Me._padChar Then
                    ' Unlike PromptChar, NUL is rejected here.
                    If Value = ChrW(0) Then
                        Throw New Exception(SR.GetString("LE_Exception_5"))
                    End If

                    If (ChrW(8) & ChrW(9) & ChrW(19)).IndexOf(Value) >= 0 Then
                        Throw New Exception(SR.GetString("LE_Exception_6"))
                    End If

                    Me._padChar = Value
                    Me.UIElement.DirtyChildElements()
                    Me.NotifyPropChange(PropertyIds.PadChar)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Determines the padding between elements of the control.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraMaskedEdit_P_Padding")> _
        Public Shadows Property Padding() As Integer
            Get
                Return Me._padding
            End Get
            Set(ByVal Value As Integer)
                If Value <> Me._padding Then
                    ' Checked only when the value changes. The default is DEFAULT_PADDING.
                    If Value < 0 Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LER_Exception_29"), Value, SR.GetString("LER_Exception_30"))
                    End If

                    Me._padding = Value
                    Me.SetIdealHeight()

                    If Not Me.UIElement Is Nothing Then
                        Me.UIElement.DirtyChildElements()
                    End If

                    Me.NotifyPropChange(PropertyIds.Padding)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the properies of the object have been set to values different than their defaults.
        ''' </summary>
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">used by the property browser to determine the property display in the property browser/grid.</p>
        ''' </remarks>
        Public Function ShouldSerializePadding() As Boolean
            Return DEFAULT_PADDING <> Me._padding
        End Function

        ''' <summary>
        ''' Resets the <see cref="Padding"/> property back to its initial value
        ''' </summary>
        Public Sub ResetPadding()
            Me._padding = DEFAULT_PADDING
        End Sub

        ''' <summary>
        ''' Returns true if the properies of the object have been set to values different than their defaults.
        ''' </summary>
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">used by the property browser to determine the property display in the property browser/grid.</p>
        ''' </remarks>
        Public Function ShouldSerializePadChar() As Boolean
            Return DEFAULT_PAD_CHAR <> Me._padChar
        End Function

        ''' <summary>
        ''' Resets the <see cref="PadChar"/> property back to its initial value
        ''' </summary>
        Public Sub ResetPadChar()
            Me._padChar = DEFAULT_PAD_CHAR
        End Sub

        ''' <summary>
        ''' Returns the collection of sections for the control.
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Sections() As SectionsCollection
            Get
                Return Me.MaskEditor.Sections
            End Get
        End Property


        ''' <summary>
        ''' Returns the collection of display characters for the control.
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property DisplayChars() As DisplayCharsCollection
            Get
                ' Nothing at design time, so callers must handle that case.
                If Me.DesignMode Then
                    Return Nothing
                End If

                Return Me.MaskEditor.DisplayChars
            End Get
        End Property

        ''' <summary>
        ''' Exposes the base DesignMode at Friend level. OnLeave skips validation while it is True.
        ''' </summary>
        Friend Shadows ReadOnly Property DesignMode() As Boolean
            Get
                Return MyBase.DesignMode
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets whether or not data can be changed.
        ''' </summary>
        <LocalizedDescription("LD_UltraMaskedEdit_P_ReadOnly"), _
        DefaultValue(False)> _
        Public Property [ReadOnly]() As Boolean
            Get
                Return Me._readOnly
            End Get
            Set(ByVal Value As Boolean)
                If Me._readOnly <> Value Then
                    Me._readOnly = Value

                    Me.UIElement.DirtyChildElements()

                    Me.NotifyPropChange(PropertyIds.ReadOnly)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Determines how the control will be displayed
        ''' </summary>
        <LocalizedCategory("LC_Mask related"), _
        LocalizedDescription("LD_UltraMaskedEdit_P_DisplayMode")> _
        Public Property DisplayMode() As MaskMode
            Get
                Return Me._displayMode
            End Get
            Set(ByVal Value As MaskMode)
                If Not System.Enum.IsDefined(GetType(MaskMode), Value) Then
                    Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LER_Exception_31"), CType(Value, Integer), GetType(MaskMode))
                End If

                If Value <> Me._displayMode Then
                    Me._displayMode = Value

                    ' When setting this property, we should dirty the 
                    ' child elements, but we should not recalc
                    ' if the control's textbox has focus, since the
                    ' text will be going to the data mode, not the
                    ' display mode
                    '
                    If (Not Me.Focused) Then
                        Me.UIElement.DirtyChildElements()
                    End If

                    Me.NotifyPropChange(PropertyIds.DisplayMode)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the properies of the object have been set to values different than their defaults.
        ''' </summary>
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">used by the property browser to determine the property display in the property browser/grid.</p>
        ''' </remarks>
        Public Function ShouldSerializeDisplayMode() As Boolean
            Return MaskMode.IncludeBoth <> Me._displayMode
        End Function

        ''' <summary>
        ''' Resets the <see cref="DisplayMode"/> property back to its initial value
        ''' </summary>
        Public Sub ResetDisplayMode()
            Me._displayMode = MaskMode.IncludeBoth
        End Sub

        ''' <summary>
        ''' Determines how the control's Value will be represented
        ''' </summary>
        <LocalizedDescription("LD_UltraMaskedEdit_P_DataMode"), _
        LocalizedCategory("LC_Mask related")> _
        Public Property DataMode() As Infragistics.Win.UltraWinMaskedEdit.MaskMode
            Get
                Return Me._dataMode
            End Get
            Set(ByVal Value As Infragistics.Win.UltraWinMaskedEdit.MaskMode)
                If Not System.Enum.IsDefined(GetType(MaskMode), Value) Then
                    Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LER_Exception_32"), CType(Value, Integer), GetType(MaskMode))
                End If

                If Value <> Me._dataMode Then
                    Me._dataMode = Value

                    ' When setting this property, we should not dirty the child elements
                    ' because none of the display has changed.
                    '
                    Me.NotifyPropChange(PropertyIds.DataMode)
                End If
            End Set
        End Property


        <LocalizedDescription("LD_UltraMaskedEdit_P_ClipMode"), _
        LocalizedCategory("LC_Mask related")> _
        Public Property ClipMode() As Infragistics.Win.UltraWinMaskedEdit.MaskMode
            Get
                Return Me._clipMode
            End Get
            Set(ByVal Value As Infragistics.Win.UltraWinMaskedEdit.MaskMode)
                If Not System.Enum.IsDefined(GetType(MaskMode), Value) Then
                    Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LER_Exception_33"), CType(Value, Integer), GetType(MaskMode))
                End If

                If Value <> Me._clipMode Then
                    Me._clipMode = Value
                    Me.NotifyPropChange(PropertyIds.ClipMode)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the properies of the object have been set to values different than their defaults.
        ''' </summary>
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">used by the property browser to determine the property display in the property browser/grid.</p>
        ''' </remarks>
        Public Function ShouldSerializeDataMode() As Boolean
            Return MaskMode.IncludeLiterals <> Me._dataMode
        End Function

        ''' <summary>
        ''' Resets the <see cref="DataMode"/> property back to its initial value
        ''' </summary>
        Public Sub ResetDataMode()
            Me._dataMode = MaskMode.IncludeLiterals
        End Sub

        ''' <summary>
        ''' Returns true if the properies of the object have been set to values different than their defaults.
        ''' </summary>
        ''' <returns>Returns true if the properies of the object have been set to values different than their defaults.</returns>
        ''' <remarks>
        ''' <p class="body">used by the property browser to determine the property display in the property browser/grid.</p>
        ''' </remarks>
        Public Function ShouldSerializeClipMode() As Boolean
            Return MaskMode.IncludeLiterals <> Me._clipMode
        End Function

        ''' <summary>
        ''' Resets the <see cref="ClipMode"/> property back to its initial value
        ''' </summary>
        Public Sub ResetClipMode()
            Me._clipMode = MaskMode.IncludeLiterals
        End Sub

        ''' <summary>
        ''' Returns value indicating the state within the editor.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public ReadOnly Property CurrentState() As Infragistics.Win.UltraWinMaskedEdit.MaskedEditState
            Get
                Return MaskEditor.CurrentState
            End Get
        End Property

        ''' <summary>
        ''' Returns an object used to configure keyboard mappings for specific <see cref="MaskedEditAction"/>, 
        ''' effectively controlling data manipulation and data entry.
        ''' </summary>
        <Browsable(False), _
                DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property KeyActionMappings() As Infragistics.Win.UltraWinMaskedEdit.KeyActionMappings
            Get
                Return Me.MaskEditor.KeyActionMappings
            End Get
        End Property

        Public Overridable Function PerformAction(ByVal actionCode As MaskedEditAction, ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            Return Me.MaskEditor.PerformAction(actionCode, shift, control)
        End Function

        Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
            MyBase.OnVisibleChanged(e)

            ' If the control's being disposed or being disposed, then don't proceed.
            '
            If Me.IsDisposed OrElse Me.Disposing Then
                Return
            End If

            ' If the control is not visible on VisibleChanged then when it becomes 
            ' visible at a later point, the text in the embeddable editor
            ' should get selected.
            '
            Me.selectAllInGotFocus = True

            ' While editing, the caret moves to the start with nothing selected. The full
            ' selection happens again on the next Enter.
            If Me.MaskEditor.IsInEditMode Then
                Me.MaskEditor.SelectionStart = 0
                Me.MaskEditor.SelectionLength = 0
            End If

        End Sub

        Friend Overloads Sub Beep()
            Me.MaskEditor.Beep()
        End Sub

        ''' <summary>
        ''' Determines whether the insertion position (cursor) can move best less than one section a time.
        ''' </summary>
        ''' <seealso cref="Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit.Sections"/>
        <LocalizedDescription("LDR_UltraMaskedEdit_P_AllowShiftingAcrossSections"), _
        LocalizedCategory("LC_Behavior"), _
        DefaultValue(True)> _
        Public Property AllowShiftingAcrossSections() As Boolean
            Get
                Return Me.MaskEditor.AllowShiftingAcrossSections
            End Get
            Set(ByVal Value As Boolean)
                ' The clone is updated before the change test on the internal editor and is not
                ' subject to it.
                If Not Me._externalEditor Is Nothing Then
                    Me._externalEditor.AllowShiftingAcrossSections = Value
                End If

                If Me.MaskEditor.AllowShiftingAcrossSections <> Value Then
                    Me.MaskEditor.AllowShiftingAcrossSections = Value

                    Me.NotifyPropChange(PropertyIds.AllowShiftingAcrossSections)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns whether the current value contained in the control is valid and completely filled out.
        ''' </summary>
        ''' <returns><b>True</b> if the text is completely filled out, otherwise <b>false</b></returns>
        ''' <remarks>
        ''' <p class="body">This method is affected by the <see cref="Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit.Nullable"/> property.  Notice that it the <see cref="Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit.Nullable"/> property is set to false (not nullable), this method will return false
        ''' when no data has been entered.</p>
        ''' </remarks>
        ''' <seealso cref="Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit.InputMask"/>
        ''' <seealso cref="Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit.Nullable"/>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsFullyInput() As Boolean
            Get
                Return Me.MaskEditor.IsValid
            End Get
        End Property

#End Region ' UltraMaskedEdit Properties

#Region "Leave Events"

        ' Method for timer tick
        '
        Private Sub LostFocusTimerTick(ByVal sender As Object, ByVal e As EventArgs)

            If Not Me.lostFocusTimer Is Nothing Then
                Me.lostFocusTimer.Stop()
            End If

            Try
                ' Give the focus back to this control.
                '
                Dim perm As New UIPermission(UIPermissionWindow.AllWindows)
                ' Setting ActiveControl needs window permission under code access security, and
                ' the assert grants it for this call. Any failure is swallowed, and the shared
                ' slot is still cleared below.
                perm.Assert()

                Dim parentControl As IContainerControl = Me.GetContainerControl()

                If parentControl IsNot Nothing Then
                    ' A control with no container control is left as it is.
                    parentControl.ActiveControl = Me
                End If

                System.Security.CodeAccessPermission.RevertAssert()
            Catch
            End Try

            ' The focus has been restored, so no control is being validated anymore.
            '
            UltraMaskedEdit.maskedEditCurrentlyBeingValidated = Nothing

        End Sub

        ''' <summary>
        ''' Focus is given back from a timer tick rather than inside Leave, after the current focus
        ''' change has finished. The shared slot is claimed before the timer starts, so a Leave that
        ''' runs meanwhile on another masked edit sees it and skips its own validation.
        ''' </summary>
        Friend Sub StartLostFocusTimer()

            If Me.lostFocusTimer Is Nothing Then
                Me.lostFocusTimer = Infragistics.Win.Utilities.CreateTimer()

                ' Interval is in milliseconds. A Windows Forms timer ticks through the message
                ' loop, so the tick runs only after the pending focus change has been processed.
                Me.lostFocusTimer.Interval = 5

                AddHandler Me.lostFocusTimer.Tick, AddressOf Me.LostFocusTimerTick
            End If

            ' This variable is set back to null when the timer is triggered leading to 
            ' LostFocusTimerTick.
            UltraMaskedEdit.maskedEditCurrentlyBeingValidated = Me

            Me.lostFocusTimer.Start()
        End Sub

        Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)

            ' if the value was not modified then select all
            If Me.selectAllInGotFocus AndAlso (Not Me.inMouseDown) Then
                Me.SelectAll()
            End If


            ' clear so we won't mess with out selection since now the
            ' contols internal value will have changed
            '
            Me.selectAllInGotFocus = False


            MyBase.OnEnter(e)

        End Sub

        ''' <summary>
        ''' Validates the entry when focus leaves. Validation is skipped when ignoreOnLeave is set,
        ''' at design time, and while another masked edit holds the shared validation slot. Without
        ''' the last check, a control pulling focus back would trigger validation on every masked
        ''' edit the focus passed through.
        ''' </summary>
        Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)

            If Me.ignoreOnLeave OrElse _
                Me.DesignMode OrElse _
                (Not UltraMaskedEdit.maskedEditCurrentlyBeingValidated Is Nothing _
                AndAlso Not Me Is UltraMaskedEdit.maskedEditCurrentlyBeingValidated) Then

                MyBase.OnLeave(e)
                Return
            End If

            Dim errorMessage As String = Nothing

            Dim dataIsValid As Boolean = True

            ' Ensure that the value can be retrieved without errors
            '
            Try
                Dim v As Object = Me.MaskEditor.Value
            Catch ex As Exception
                dataIsValid = False
                errorMessage = SR.GetString("LDR_InvalidTextForMask") & vbLf & ex.Message
            End Try

            ' Ensure that the data is fully and validly input
            '
            If dataIsValid AndAlso Not Me.IsFullyInput Then
                dataIsValid = False
                errorMessage = SR.GetString("LDR_InvalidTextForMask")
            End If

            ' The event depends only on IsFullyInput. The message carries the exception text when
            ' reading the editor's Value failed above. Without sections, IsInitialized is False
            ' and no error is raised.
            If Me.IsInitialized AndAlso Not Me.IsFullyInput Then
                ' Create the args to fire the event, pre-populate with the default properties
                '
                Dim validationArgs As New MaskValidationErrorEventArgs(errorMessage)

                Me.OnMaskValidationError(validationArgs)

                If validationArgs.Beep Then
                    Me.Beep()
                End If

                ' Revert prefers the assigned Value over the assigned Text. Both routes also clear
                ' the modified flag and re-arm select-all.
                If validationArgs.Revert Then
                    If Not Me.origData Is Nothing Then
                        Me.Value = Me.origData
                    ElseIf Not Me.origText Is Nothing Then
                        Me.Text = Me.origText
                    End If
                End If

                ' With RetainFocus the method returns without calling MyBase.OnLeave, so Leave
                ' handlers do not run for this departure. The timer, or the cancelled Validating,
                ' then keeps focus here.
                If validationArgs.RetainFocus Then
                    Me.StartLostFocusTimer()

                    ' Don't allow the control to leave (retain focus)
                    Me.UIElement.DirtyChildElements()

                    Return
                End If

            End If

            MyBase.OnLeave(e)

        End Sub

        ''' <summary>
        ''' Toggles the edit mode between insert and overwrite mode.
        ''' </summary>
        Public Sub ToggleInsertMode()
            Me.MaskEditor.ToggleInsertMode()
        End Sub

#End Region ' Leave Events

#Region "On Create Control"

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()

            ' if a type was auto-sensed, fire the data type change
            '
            If Me.cachedAutoSensedType <> EditAsType.AutoSense Then

                Dim e As New DataTypeChangedEventArgs(If(Me.origData IsNot Nothing, Me.origData.GetType(), Nothing), Me.cachedAutoSensedType, Me.cachedInputMask)
                Me.OnDataTypeChanged(e)

            End If

            ' If a mask was cached then call OnMaskChanged
            '
            If Me.cachedInputMask IsNot Nothing _
                AndAlso Not String.Empty.Equals(Me.cachedInputMask) Then

                Dim maskArgs As New MaskChangedEventArgs(Me.cachedInputMask)
                Me.OnMaskChanged(maskArgs)
            End If

            ' Dirty without recursing, then rebuild at once so the first paint uses the current
            ' mask.
            If Not Me.UIElement Is Nothing Then
                Me.UIElement.DirtyChildElements(False)
                Me.UIElement.VerifyChildElements(True)
            End If

        End Sub
#End Region ' OnCreateControl

#Region "Input Key"

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)

            If e.Handled Then
                Return
            End If

            ' Only keys the editor treats as input are passed to the owner, and only when no
            ' handler marked the event handled.
            If Me.MaskEditor.IsInputKey(e.KeyData) Then
                Me.EditorOwnerInfo.RaiseKeyDown(e)
            End If
        End Sub

        Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
            MyBase.OnKeyUp(e)

            If e.Handled Then
                Return
            End If

            ' Same filter as OnKeyDown.
            If Me.MaskEditor.IsInputKey(e.KeyData) Then
                Me.EditorOwnerInfo.RaiseKeyUp(e)
            End If
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)

            If e.Handled Then
                Return
            End If

            ' Characters are forwarded without the input-key filter.
            Me.EditorOwnerInfo.RaiseKeyPress(e)
        End Sub

        Protected Overrides Function IsInputChar(ByVal charCode As Char) As Boolean
            ' If the ALT key is pressed return false indicating that we don't want to
            ' handle the key (i.e. don't show it as part of the text).
            '
            If ((System.Windows.Forms.Control.ModifierKeys And Keys.Alt) = Keys.Alt) Then
                Return False
            Else
                Return True
            End If

        End Function

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Return Me.MaskEditor.IsInputKey(keyData)
        End Function

        ''' <summary>
        ''' Determines if insert mode is enabled for text.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">When true, any selected text will be replaced, and any text at the insertion point will be moved down to make room for the text typed.</p>
        ''' <p class="body">When false, any existing text will be overwritten by the characters typed.</p>
        ''' </remarks>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property InsertMode() As Boolean
            Get
                Return Me.MaskEditor.InsertMode
            End Get
            Set(ByVal Value As Boolean)
                Me.MaskEditor.InsertMode = Value

                Me.NotifyPropChange(PropertyIds.InsertMode)
            End Set
        End Property

#End Region ' Input Key

#Region "Control UI Element"

        ' set the control ui element
        '
        <Browsable(False), _
            DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Protected Overrides ReadOnly Property ControlUIElement() As Infragistics.Win.ControlUIElementBase
            Get
                If element Is Nothing Then
                    ' Starts with Bounds. OnResize later sets it to ClientRectangle.
                    Me.element = New MaskedEditControlUIElement(Me)
                    Me.element.Rect = Me.Bounds
                End If

                Return element
            End Get
        End Property

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property UIElement() As ControlUIElementBase
            Get
                ' Returns the field without creating it. It is Nothing before ControlUIElement or
                ' MaskEditor is first read, and after Dispose.
                Return Me.element
            End Get
        End Property

#End Region ' Control UI Element

#Region "IsInitialized"

        ''' <summary>
        ''' Returns true if the control was initialized with elements and sections
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsInitialized() As Boolean
            Get
                ' Requires parsed sections. With no sections, OnLeave raises no validation error.
                Return Not Me.UIElement Is Nothing AndAlso Not Me.Sections Is Nothing AndAlso Me.Sections.Count > 0
            End Get
        End Property

#End Region ' IsInitialized

#Region "Selection"

        <Browsable(False), _
            DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property SelectionStart() As Integer
            Get
                Return Me.MaskEditor.SelectionStart
            End Get
            Set(ByVal Value As Integer)
                Me.MaskEditor.SelectionStart = Value
            End Set
        End Property

        <Browsable(False), _
          DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property SelectionLength() As Integer
            Get
                Return Me.MaskEditor.SelectionLength
            End Get
            Set(ByVal Value As Integer)
                Me.MaskEditor.SelectionLength = Value
            End Set
        End Property

        ''' <summary>
        ''' Deletes selected text from the editor
        ''' </summary>
        ''' <returns>false if edit, true if deleted</returns>
        Public Overridable Function Delete() As Boolean
            Return Me.MaskEditor.Delete()
        End Function

        ''' <summary>
        ''' Same as PerformAction(MaskedEditAction.Cut, false, false);
        ''' </summary>
        Public Sub Cut()
            Me.PerformAction(MaskedEditAction.Cut, False, False)
        End Sub

        ''' <summary>
        ''' Same as PerformAction(MaskedEditAction.Paste, false, false);
        ''' </summary>
        Public Sub Paste()
            Me.PerformAction(MaskedEditAction.Paste, False, False)
        End Sub

        ''' <summary>
        ''' Selects all the text in the editor
        ''' </summary>
        Public Sub SelectAll()
            Me.MaskEditor.SelectAll()
        End Sub

        ''' <summary>
        ''' Selects a range of text in the editor
        ''' </summary>
        ''' <param name="start">The character index of the first character to select</param>
        ''' <param name="length">The number of characters to select</param>
        Public Overloads Sub [Select](ByVal start As Integer, ByVal length As Integer)
            Me.SelectionStart = start
            Me.SelectionLength = length
        End Sub

        ''' <summary>
        ''' Copies the currently selected text to the clipboard.
        ''' </summary>
        Public Sub Copy()
            Me.PerformAction(MaskedEditAction.Copy, False, False)
        End Sub

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property SelectedText() As String
            Get
                Return Me.MaskEditor.SelectedText
            End Get
            Set(ByVal Value As String)
                Me.MaskEditor.SelectedText = Value
                Me.NotifyPropChange(PropertyIds.SelectedText)
            End Set
        End Property

#End Region ' Selection

        '
        ' New defaults (use default constants for consistancy)
        '
        Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
            Get
                ' Width 100. Height is the measured ideal height.
                Return New Size(100, Me.IdealHeight)
            End Get
        End Property

        ' set the idealheight.
        '
        Private Sub SetIdealHeight()
            ' Height follows IdealHeight only while AutoSize is on.
            If Me.AutoSize Then
                MyBase.Height = Me.IdealHeight
            End If
        End Sub

        <LocalizedDescription("LD_UltraMaskedEdit_P_AutoSize"), _
        LocalizedCategory("LC_Behavior")> _
        Public Shadows Property AutoSize() As Boolean
            Get
                Return Me._autoSize
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._autoSize Then
                    Me._autoSize = value

                    ' Turning AutoSize off keeps the current height.
                    If Me._autoSize Then
                        Me.SetIdealHeight()
                    End If

                    Me.NotifyPropChange(PropertyIds.AutoSize)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true the value of the <see cref="AutoSize"/> property is not the default.
        ''' </summary>
        ''' <returns>True if the value of the <see cref="AutoSize"/> property has changed.</returns>
        Public Function ShouldSerializeAutoSize() As Boolean
            Return Not Me._autoSize
        End Function

        ''' <summary>
        ''' Resets the <see cref="AutoSize"/> property back to its initial value of True.
        ''' </summary>
        Public Function ResetAutoSize() As Boolean
            ' Reset the AutoSize without checking for default since
            ' it has no "persistable default"
            '
            Me._autoSize = True

            ' Always True.
            Return Me._autoSize
        End Function

        ' return the height based on the font height
        '
        Private ReadOnly Property IdealHeight() As Integer
            Get
                ' Reading this creates the internal editor to measure with.
                Return MaskEditor.GetSize(Me.EditorOwnerInfo, Nothing, True, False, True).Height
            End Get
        End Property

        Friend Sub SectionPropChanged(ByVal info As Infragistics.Shared.PropChangeInfo)
            ' reset the idealheight and redraw
            '
            Me.SetIdealHeight()
            If Not Me.UIElement Is Nothing Then
                Me.UIElement.DirtyChildElements()
            End If
        End Sub

        Protected ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
            Get

                If _subObjectPropChangeHandler Is Nothing Then
                    _subObjectPropChangeHandler = New Infragistics.Shared.SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
                End If

                Return _subObjectPropChangeHandler
            End Get
        End Property

        Friend Sub OnSubObjectPropChanged(ByVal info As Infragistics.Shared.PropChangeInfo)
            ' Height and redraw are updated for every source, but only recognised sources are
            ' forwarded as property changes.
            SetIdealHeight()
            If Not Me.UIElement Is Nothing Then
                Me.UIElement.DirtyChildElements()
            End If

            Dim pId As PropertyIds

            ' Figure out which property has changed
            '
            If Me.HasAppearance AndAlso info.Source Is Me._appearanceHolder.RootAppearance Then
                pId = PropertyIds.Appearance
            ElseIf Me.HasMaskLiteralsAppearance AndAlso info.Source Is Me._maskLiteralsAppearanceHolder.RootAppearance Then
                pId = PropertyIds.MaskLiteralsAppearance
            ElseIf Me.HasPromptCharacterAppearance AndAlso info.Source Is Me._promptCharacterAppearanceHolder.RootAppearance Then
                pId = PropertyIds.PromptCharacterAppearance
            ElseIf info.Source Is Me.Sections Then
                pId = PropertyIds.Sections
            Else
                Return
            End If

            Me.NotifyPropChange(pId, info)
        End Sub

        ''' <summary>
        ''' Fired when the font for the editor is changed
        ''' </summary>
        ''' <param name="e">Event arguments</param>
        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            MyBase.OnFontChanged(e)
            SetIdealHeight()
        End Sub

        ''' <summary>
        ''' Provides an about dialog with assembly and licensing information.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Clicking the elipsis (Begin ... End) will display a readonly dialog box containing information regarding version and assembly info.</p>
        ''' </remarks> 
        <LocalizedDescription("LD_UltraMaskedEdit_P_About"), _
        DesignOnly(True), EditorBrowsable(EditorBrowsableState.Never), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Editor(GetType(AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        LocalizedCategory("LC_Design"), _
        ParenthesizePropertyName(True)> _
        Public ReadOnly Property About() As Object
            Get
                Return Nothing
            End Get
        End Property


        Private ReadOnly Property IUltraLicensedComponent_License() As Infragistics.Shared.UltraLicense Implements Infragistics.Shared.IUltraLicensedComponent.License
            Get
                Return Me.license
            End Get
        End Property

        ' override for the opacity, alphas, brush, etc...
        '
        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            ' When AutoSize is on, the height is set to IdealHeight first. The element then takes
            ' the new client area.
            Me.SetIdealHeight()
            MyBase.OnResize(e)

            If Not Me.element Is Nothing Then
                Me.element.Rect = Me.ClientRectangle
            End If
        End Sub

        Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
            If Not Me.lostFocusTimer Is Nothing AndAlso Me.lostFocusTimer.Enabled Then

                ' This variable would otherwise be set back to null when the timer is 
                ' triggered leading to LostFocusTimerTick.
                '
                If Not Me.lostFocusTimer Is Nothing Then

                    If Me Is UltraMaskedEdit.maskedEditCurrentlyBeingValidated Then
                        UltraMaskedEdit.maskedEditCurrentlyBeingValidated = Nothing
                    End If

                    Me.lostFocusTimer.Stop()
                End If

                ' Leave runs before Validating, so a timer still running here means OnLeave asked
                ' to keep focus. Cancelling validation keeps focus by the normal route, so the
                ' timer is stopped and the shared slot is released here instead of waiting for the
                ' tick.
                e.Cancel = True
                Return
            End If

            MyBase.OnValidating(e)
        End Sub

#Region "MinAndMaxValues"
        ''' <summary>
        ''' Specifies the minimum value 
        ''' </summary>
        ''' <remarks>
        ''' 	<p class="body">The <b>MinValue</b> and <b>MaxValue</b> properties are used to restrict the range of 
        '''     numeric values that are set.</p>
        ''' </remarks>
        ''' <seealso cref="UltraMaskedEdit.MaxValue"/>
        <LocalizedDescription("LDR_MinValue"), _
        LocalizedCategory("LC_Behavior"), _
        Editor(GetType(PrimitiveTypeUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        TypeConverter(GetType(PrimitiveTypeConverter))> _
        Public Property MinValue() As Object
            Get
                Return Me._minValue
            End Get
            Set(ByVal value As Object)
                ' Compared by reference, and boxed values are distinct objects, so assigning the
                ' number 5 twice notifies twice.
                If Me._minValue IsNot value Then
                    Me._minValue = value
                    Me.NotifyPropChange(PropertyIds.MinValue)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the maximum value 
        ''' </summary>
        ''' <remarks>
        ''' 	<p class="body">The <b>MinValue</b> and <b>MaxValue</b> properties are used to restrict the range of 
        '''     numeric values that are set.</p>
        ''' </remarks>
        ''' <seealso cref="UltraMaskedEdit.MinValue"/>
        <LocalizedDescription("LDR_MaxValue"), _
        LocalizedCategory("LC_Behavior"), _
        Editor(GetType(PrimitiveTypeUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        TypeConverter(GetType(PrimitiveTypeConverter))> _
        Public Property MaxValue() As Object
            Get
                Return Me._maxValue
            End Get
            Set(ByVal value As Object)
                ' Same reference comparison as MinValue.
                If Me._maxValue IsNot value Then
                    Me._maxValue = value
                    Me.NotifyPropChange(PropertyIds.MaxValue)
                End If
            End Set
        End Property

        Public Function ShouldSerializeMinValue() As Boolean
            Return Not (Nothing Is Me._minValue)
        End Function

        Public Function ShouldSerializeMaxValue() As Boolean
            Return Not (Nothing Is Me._maxValue)
        End Function

        Public Sub ResetMinValue()
            Me.MinValue = Nothing
        End Sub

        Public Sub ResetMaxValue()
            Me.MaxValue = Nothing
        End Sub
#End Region ' MinMaxValues

#Region "NullText Accessors"

        Friend ReadOnly Property IsShowingNullText() As Boolean
            Get


                ' True when there is no UI element or no EditorWithMaskEmbeddableUIElement
                ' descendant. False once that element is present.
                If Not Me.UIElement Is Nothing Then
                    Dim uiElement2 As EditorWithMaskEmbeddableUIElement

                    uiElement2 = CType(Me.UIElement.GetDescendant(GetType(EditorWithMaskEmbeddableUIElement)), EditorWithMaskEmbeddableUIElement)

                    If Not uiElement2 Is Nothing Then
                        Return False
                    End If
                End If

                Return True
            End Get
        End Property

#End Region 'NullText Accessors


        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            Try
                ' Set for the whole handler so that OnEnter, which can run during Focus below,
                ' skips select-all. Finally clears it even when a handler throws.
                Me.inMouseDown = True

                If Me.IsShowingNullText Then
                    MyBase.OnMouseDown(e)
                    ' Focus is taken explicitly when null text is shown, and the elements are then
                    ' rebuilt for editing.
                    Me.Focus()

                    If Not Me.UIElement Is Nothing Then
                        Me.UIElement.DirtyChildElements()
                    End If

                Else
                    MyBase.OnMouseDown(e)
                End If
            Finally
                Me.inMouseDown = False
            End Try
        End Sub


        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)

            If Not Me.UIElement Is Nothing Then
                Me.UIElement.DirtyChildElements()
            End If

        End Sub


        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)

            ' Elements are rebuilt immediately and the caret goes to the start before the base
            ' raises GotFocus.
            If IsShowingNullText Then
                If Not Me.UIElement Is Nothing Then
                    Me.UIElement.DirtyChildElements(True)
                End If

                Me.SelectionStart = 0
            End If

            MyBase.OnGotFocus(e)

        End Sub

        Friend ReadOnly Property ThemesBeingUsed() As Boolean
            Get
                ' All four conditions must hold.
                Return Me.SupportThemes AndAlso _
                    XPThemes.ThemesSupported AndAlso _
                    XPThemes.IsThemeActive AndAlso _
                    XPThemes.AppControlsThemeThemed
            End Get
        End Property

        Protected Overrides ReadOnly Property InternalEditor() As UltraWinEditors.EmbeddableEditorButtonBase
            Get
                Return Me.MaskEditor
            End Get
        End Property

        Protected Overrides ReadOnly Property HasInternalEditor() As Boolean
            Get
                Return Not Me._internalEditor Is Nothing
            End Get
        End Property


        Protected Overrides ReadOnly Property ExternalEditor() As UltraWinEditors.EmbeddableEditorButtonBase
            Get
                ' Reading this creates the clone. HasExternalEditor tests without creating it.
                Return TryCast(Me.Editor, UltraWinEditors.EmbeddableEditorButtonBase)
            End Get
        End Property


        Protected Overrides ReadOnly Property HasExternalEditor() As Boolean
            Get
                Return Not Me._externalEditor Is Nothing
            End Get
        End Property

        Protected Overrides ReadOnly Property EditorOwner() As Infragistics.Win.EmbeddableEditorOwnerBase
            Get
                Return Me.EditorOwnerInfo
            End Get
        End Property

        ''' <summary>
        ''' Returns the System.Type object of the .Net data type represented
        ''' by this property value.
        ''' </summary>
        Private ReadOnly Property EditType() As System.Type Implements IEditType.EditType
            Get
                ' Same rules as GetDataType, so AutoSense reports the runtime type of the last
                ' sensed Value.
                Return Me.GetDataType()
            End Get
        End Property

        Protected Overridable ReadOnly Property DefaultTabNavigation() As MaskedEditTabNavigation
            Get
                Return MaskedEditTabNavigation.NextSection
            End Get
        End Property

        Public Property TabNavigation() As MaskedEditTabNavigation
            Get
                Return Me._tabNavigation
            End Get
            Set(ByVal value As MaskedEditTabNavigation)

                If Me._tabNavigation <> value Then
                    Me._tabNavigation = value

                    ' Pushed only when the editor exists. MaskEditor copies the value when it
                    ' creates the editor.
                    If Me.HasInternalEditor Then
                        Me._internalEditor.TabNavigation = value
                    End If

                    Me.NotifyPropChange(PropertyIds.TabNavigation)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Resets the <see cref="TabNavigation"/> property to its default state.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetTabNavigation()
            ' Goes through the setter so the internal editor is updated too.
            Me.TabNavigation = Me.DefaultTabNavigation
        End Sub

        Protected Function ShouldSerializeTabNavigation() As Boolean
            Return Me.TabNavigation <> Me.DefaultTabNavigation
        End Function

        Protected Overrides ReadOnly Property SupportsEditorWithMask() As Boolean
            Get
                Return True
            End Get
        End Property

    End Class

End Namespace
