Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinEditors

    ''' <summary>
    ''' An Ultra Check Editor control
    ''' </summary>
    <Designer(GetType(UltraCheckEditorDesigner), GetType(IDesigner))>
    <DefaultProperty("Checked")>
    <DefaultEvent("CheckedChanged")>
    <ToolboxBitmap(GetType(UltraCheckEditor))>
    Partial Public Class UltraCheckEditor
        Inherits UltraControlBase
        Implements IProvidesEmbeddableEditor, Infragistics.Shared.IUltraLicensedComponent

#Region "Constructor"

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New()
            ' Call License function for validation - if it fails,
            ' then a LicenseException will be thrown
            '
            Try
                ' FileNotFoundException is swallowed, leaving m_license as Nothing. Any other
                ' exception from Validate, such as LicenseException, propagates out of the
                ' constructor.
                Me.m_license = TryCast(System.ComponentModel.LicenseManager.Validate(GetType(UltraCheckEditor), Me), Infragistics.Shared.UltraLicense)
            Catch ex As System.IO.FileNotFoundException
                ' no license found so far
                ' do nothing
            End Try

            ' Windows Forms rejects a transparent BackColor unless this style is set.
            Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)

            ' This creates the components container that Dispose releases.
            Me.InitializeComponent()
        End Sub

        ''' <summary>
        ''' EditorMouseDownEventHandler caches the delegate, so each call adds the same instance.
        ''' Hooking the same element twice adds it twice.
        ''' </summary>
        Friend Sub HookIntoEditorMouseEvents(ByVal element As EmbeddableUIElementBase)
            ' Hook into the editor's MouseDown event.
            '
            AddHandler element.MouseDown, Me.EditorMouseDownEventHandler
        End Sub

        ' Hook into the editor's MouseDown event.
        '
        Private m_editorMouseDownEventHandler As EmbeddableMouseDownEventHandler = Nothing
        Private ReadOnly Property EditorMouseDownEventHandler As EmbeddableMouseDownEventHandler
            Get
                ' The delegate is created once and reused, so a RemoveHandler using this property
                ' matches the instance that was added.
                If Me.m_editorMouseDownEventHandler Is Nothing Then
                    Me.m_editorMouseDownEventHandler = New EmbeddableMouseDownEventHandler(AddressOf Me.Editor_MouseDown)
                End If

                Return Me.m_editorMouseDownEventHandler
            End Get
        End Property

        Private Sub Editor_MouseDown(ByVal sender As Object, ByVal e As EmbeddableMouseDownEventArgs)
            ' Every mouse-down from an element hooked through HookIntoEditorMouseEvents is flagged
            ' as eaten.
            e.EatMessage = True
        End Sub

        ''' <summary>
        ''' Overrides OnGotFocus to set the focus to the inner editor
        ''' </summary>
        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            ' delegate the focus to the inner editor
            Me.CheckEditor.Focus()
            ' Focus is passed to the inner editor before the base raises GotFocus.
            MyBase.OnGotFocus(e)
        End Sub

        ''' <summary>
        ''' Paints the control.
        ''' </summary>
        ''' <param name="pe">Contains the event data.</param>
        Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(pe)
        End Sub

        ''' <summary>
        ''' Gets the ui element for the control.
        ''' </summary>
        Protected Overrides ReadOnly Property ControlUIElement As ControlUIElementBase
            Get
                ' Created on first use and reused for the life of the control.
                If Me.mainElement Is Nothing Then
                    Me.mainElement = New Infragistics.Win.UltraWinEditors.UltraCheckControlUIElement(Me)
                End If

                Return Me.mainElement
            End Get
        End Property

        ''' <summary>
        ''' We need to override IsMnemonic functionality (actually 
        ''' we just need to provide it) for the Label to work 
        ''' correctly.  Requests that we figure out if this character 
        ''' represents a valid Mnemonic for this control.  If the 
        ''' character represents a valid Mnemonic, it should do
        ''' whatever would happen if the user hit that mnemonic and
        ''' return true.  Otherwise it should return false as this 
        ''' character is not a valid
        ''' </summary>
        Protected Overrides Function ProcessMnemonic(ByVal ch As Char) As Boolean
            ' Both UseMnemonics and an ampersand marker in Text are needed. For example, Text
            ' "&Active" matches 'a'.
            If Me.UseMnemonics AndAlso System.Windows.Forms.Control.IsMnemonic(ch, Me.Text) Then
                ' The check state toggles only after focus was taken. If Focus fails, the mnemonic
                ' is reported as unhandled and the base is not consulted.
                If Me.Focus() Then
                    Me.DoCheck()

                    Return True
                End If

                ' We couldn't focus so just return false
                Return False
            End If

            ' We didn't have this mnemonic - let the base try
            ' to figure it out
            Return MyBase.ProcessMnemonic(ch)
        End Function

        ''' <summary>
        ''' Determines if the specified character is a valid input character -- that is, does something 
        ''' with it if it appears inside the command sent to PerformKeyPress().
        ''' </summary>
        ''' <param name="charCode">The character to test</param>
        ''' <returns>True if it's a valid input character, otherwise false</returns>
        Protected Overrides Function IsInputChar(ByVal charCode As Char) As Boolean
            ' The control eats keystrokes while the mnemonic is being pressed.
            ' The only way to check if the ALT key is being pressed is through
            ' the ModifierKeys property.
            '
            Return If((System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Alt) = System.Windows.Forms.Keys.Alt, False, True)
        End Function

        ''' <summary>
        ''' Overrides OnEnabledChanged to dirty the control's UIElement.
        ''' </summary>
        ''' <param name="e">Contains the event data</param>
        Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
            ' The check box is grayed out along with the rest of the control
            ' when the control is disabled.
            '
            MyBase.OnEnabledChanged(e)
            If Me.UIElement IsNot Nothing Then
                Me.UIElement.DirtyChildElements()
            End If
        End Sub

        ''' <summary>
        ''' Gets the owner info used by the editors of this control.
        ''' </summary>
        Friend ReadOnly Property OwnerInfo As EmbeddableEditorOwnerBase
            Get
                ' Created once and shared by the cloned editor and the accessibility child.
                If Me.m_ownerInfo Is Nothing Then
                    Me.m_ownerInfo = New CheckControlOwnerInfo(Me)
                End If

                Return Me.m_ownerInfo
            End Get
        End Property

        ''' <summary>
        ''' Gets the editor this control provides.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public ReadOnly Property Editor As EmbeddableEditorBase Implements IProvidesEmbeddableEditor.Editor
            Get
                If Me.providedEditor Is Nothing Then
                    ' The clone is made once, on first access, against OwnerInfo. It is a separate
                    ' editor from CheckEditor. Settings changed later on CheckEditor reach it only
                    ' through SynchronizeEditorProperties and the DataFilter setter.
                    Me.providedEditor = TryCast(Me.CheckEditor.Clone(Me.OwnerInfo), CheckEditor)
                End If

                Return Me.providedEditor
            End Get
        End Property

        Friend ReadOnly Property IsDesignMode As Boolean
            Get
                Return MyBase.DesignMode
            End Get
        End Property

        ''' <summary>
        ''' Gets the inner check editor, creating it and hooking into its events on first use.
        ''' </summary>
        Friend ReadOnly Property CheckEditor As CheckEditor
            Get
                ' The editor is created and hooked once. Dispose removes exactly these six
                ' handlers before disposing it.
                If Me.m_checkEditor Is Nothing Then
                    Me.m_checkEditor = New CheckEditor()
                    AddHandler Me.m_checkEditor.BeforeCheckStateChanged, AddressOf Me.CheckEditor_BeforeCheckChanged
                    AddHandler Me.m_checkEditor.AfterCheckStateChanged, AddressOf Me.CheckEditor_AfterCheckChanged
                    AddHandler Me.m_checkEditor.ValidateCheckState, AddressOf Me.CheckEditor_ValidateCheckState
                    AddHandler Me.m_checkEditor.BeforeEnterEditMode, AddressOf Me.CheckEditor_BeforeEnterEditMode
                    AddHandler Me.m_checkEditor.AfterEnterEditMode, AddressOf Me.CheckEditor_AfterEnterEditMode
                    AddHandler Me.m_checkEditor.SubObjectPropChanged, AddressOf Me.CheckEditor_OnSubObjectPropChange
                End If

                Return Me.m_checkEditor
            End Get
        End Property

#End Region

#Region "Private Members"

        ' license object for this component.
        ' 
        Private m_license As Infragistics.Shared.UltraLicense = Nothing

        ' Default constants for some properites which are serialized only
        ' when they have non-default values.
        '
        Private Const defaultCheckState As System.Windows.Forms.CheckState = System.Windows.Forms.CheckState.Unchecked
        ''' <summary>
        ''' ResetChecked restores this value.
        ''' </summary>
        Private Const defaultChecked As Boolean = False
        Private Const defaultCheckAlign As System.Drawing.ContentAlignment = System.Drawing.ContentAlignment.MiddleLeft
        Private Const defaultStyle As EditCheckStyle = EditCheckStyle.Check
        Private Const defaultThreeState As Boolean = False

        ' Default .NET values for some properites which are serialized only
        ' when they have non-default values.
        '
        Private Shared ReadOnly defaultUseMnemonics As Boolean = False

        ' Default size of the control
        '
        Private Shared ReadOnly defaultControlWidth As Integer = 120
        ''' <summary>
        ''' Together with the width, this gives DefaultSize: 120 by 20 pixels.
        ''' </summary>
        Private Shared ReadOnly defaultControlHeight As Integer = 20

        ' default transparent color for the images
        '
        Private transparentColor As System.Drawing.Color = Color.Transparent

        ' check button element
        ' 
        Private m_checkEditor As CheckEditor = Nothing

        ' Reference to the inner editor this control provides for.
        ' 
        Private providedEditor As CheckEditor = Nothing

        ' Handles SubObjectPropChanged notifications
        '
        Private m_subObjectPropChangeHandler As Infragistics.Shared.SubObjectPropChangeEventHandler = Nothing

        ' AppearanceHolder that holds the main Appearance
        '
        Private appearanceHolder As AppearanceHolder = Nothing

        ''' <summary>
        ''' Created lazily by ControlUIElement and released in Dispose.
        ''' </summary>
        Private mainElement As UltraCheckControlUIElement = Nothing

        ' Holds information needed for palette and scrollbar coloring
        '
        Private m_ownerInfo As CheckControlOwnerInfo = Nothing

        ' This holds the .NET Mnemonic setting
        '
        Private m_useMnemonics As Boolean = defaultUseMnemonics

        ' This holds the state of the control before any code-generated
        ' changes that result from a user interaction to check or uncheck
        ' the item.
        '
        Private lastCheckedValue As Boolean = False

        ' This holds the state of the underlying value associated with 
        ' the Check property.  The underlying value can map directly 
        ' to true/false or checked/unchecked or be another type of 
        ' value that has been adapted using the DataFilter.
        '
        Private m_checkedValue As Object = False
        ''' <summary>
        ''' This is the backing check state, used whenever the inner editor is not in edit mode or
        ''' is still entering it.
        ''' </summary>
        Private m_checkState As System.Windows.Forms.CheckState = System.Windows.Forms.CheckState.Unchecked

        ' Holds the button style of the element used to display the editor.
        '
        Private m_buttonStyle As UIElementButtonStyle

#End Region

#Region "Properties"

#Region "Overriden Non-Browsable"

        ''' <summary>
        ''' Returns or sets the text associated with this control.
        ''' </summary>
        Public Overrides Property Text As String
            Get
                Return Me.CheckEditor.Text
            End Get
            Set(ByVal value As String)
                Me.CheckEditor.Text = value

                ' The text lives on the inner editor. Child elements are dirtied so they are
                ' rebuilt with the new text.
                Me.ControlUIElement.DirtyChildElements(True)
            End Set
        End Property

#End Region

#Region "ThreeState"

        ''' <summary>
        ''' Returns or sets whether the control will support three 
        ''' states: No check, Checked, and Indeterminate
        ''' </summary>
        <RefreshProperties(RefreshProperties.All)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        <LocalizedDescription("LD_UltraCheckEditor_P_ThreeState")>
        <LocalizedCategory("LC_Appearance")>
        <Bindable(False)>
        Public Property ThreeState As Boolean
            Get
                Return Me.CheckEditor.ThreeState
            End Get

            Set(ByVal value As Boolean)
                Me.CheckEditor.ThreeState = value
                ' The cloned editor is updated too, so embedded uses follow the control's setting.
                Me.SynchronizeEditorProperties()
                Me.ControlUIElement.DirtyChildElements(True)
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the CheckState
        ''' </summary>
        <LocalizedDescription("LD_UltraCheckEditor_P_CheckState")>
        <RefreshProperties(RefreshProperties.All)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        <LocalizedCategory("LC_Appearance")>
        <Bindable(True)>
        Public Property CheckState As System.Windows.Forms.CheckState
            Get
                ' The editor goes into edit mode when the element is clicked (or a key
                ' pressed when the element is selected). When the user clicks the check
                ' editor, BeforeCheckChanged is fired without the editor being in edit
                ' mode, so the stored check state is used. While entering edit mode the
                ' control also fires AfterCheckChanged, which sets the stored check
                ' state without firing the event.
                '
                If Not Me.CheckEditor.IsInEditMode OrElse Me.IsEnteringEditMode Then
                    ' Outside edit mode, and while edit mode is still being entered, the stored
                    ' state is the authority. Only an edit session that has fully started reports
                    ' the inner editor's live state.
                    Return Me.m_checkState
                End If

                Return Me.CheckEditor.CheckState
            End Get

            Set(ByVal value As System.Windows.Forms.CheckState)
                If Not Me.CheckEditor.IsInEditMode Then
                    Dim args As New System.ComponentModel.CancelEventArgs(False)
                    ' BeforeCheckStateChanged is raised only for a real change. Setting the
                    ' current value skips it and leaves Cancel False, so the store and the
                    ' after-change path below still run. AfterCheckStateChanged, CheckStateChanged
                    ' and CheckedValueChanged then fire even though nothing changed.
                    If value <> Me.m_checkState Then
                        RaiseEvent BeforeCheckStateChanged(Me, args)
                    End If

                    If Not args.Cancel Then
                        ' A handler that sets Cancel leaves both the stored state and the after
                        ' events untouched. CheckedValue relies on this by reading CheckState
                        ' again after assigning it.
                        Me.m_checkState = value
                    End If

                    If Not args.Cancel Then
                        Me.AfterCheckChangedHelper(value, New EventArgs())
                    End If
                Else
                    ' In edit mode the inner editor owns the state. Its own Before and After
                    ' events come back through CheckEditor_BeforeCheckChanged and
                    ' CheckEditor_AfterCheckChanged, so they are not raised here.
                    Me.CheckEditor.CheckState = value
                End If

                Me.ControlUIElement.DirtyChildElements(True)
            End Set
        End Property

        ''' <summary>
        ''' Easier way to check for the Checked property of the 
        ''' Check Editor--Checked is true unless the CheckState
        ''' is CheckState.Unchecked
        ''' </summary>
        <LocalizedDescription("LD_UltraCheckEditor_P_Checked")>
        <RefreshProperties(RefreshProperties.All)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        <LocalizedCategory("LC_Appearance")>
        <Bindable(True)>
        Public Property Checked As Boolean
            Get
                ' The inner editor is read only in edit mode; otherwise the stored state is used.
                Dim state As System.Windows.Forms.CheckState = If(Me.CheckEditor.IsInEditMode, Me.CheckEditor.CheckState, Me.m_checkState)

                ' Indeterminate counts as checked. Unchecked gives False; Checked and
                ' Indeterminate give True.
                Return state <> System.Windows.Forms.CheckState.Unchecked
            End Get

            Set(ByVal value As Boolean)
                ' True always maps to Checked. Setting True on an Indeterminate control therefore
                ' changes the state, and the change can be cancelled by BeforeCheckStateChanged.
                Me.CheckState = If(value, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)

                Me.ControlUIElement.DirtyChildElements(True)
            End Set
        End Property

        ''' <summary>
        ''' Provides the ability to bind to the value of the editor using a data filter.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Bindable(True)>
        Public Property CheckedValue As Object
            Get
                ' The stored value passes through the data filter on the way out. Callers get the
                ' owner-side form, not the raw Boolean, CheckState or DBNull kept in
                ' m_checkedValue.
                Return Me.CheckEditor.GetDataFilteredDestinationValue(Me.m_checkedValue, ConversionDirection.EditorToOwner, Me.OwnerInfo, Me)
            End Get

            Set(ByVal value As Object)
                ' The filter runs first. The type checks below apply to the editor-side value the
                ' filter returns, not to what the caller passed.
                value = Me.CheckEditor.GetDataFilteredDestinationValue(value, ConversionDirection.OwnerToEditor, Me.OwnerInfo, Me)

                ' Is compares references, so this early exit only catches the very same object. An
                ' equal value in a different box takes the full path.
                If value Is Me.m_checkedValue Then
                    Return
                End If

                ' Nothing and DBNull are both folded into DBNull, which maps to Indeterminate
                ' below.
                If value Is Nothing OrElse value Is DBNull.Value Then
                    value = DBNull.Value
                ElseIf TypeOf value Is System.Windows.Forms.CheckState Then
                    ' no conversion needed
                ElseIf TypeOf value Is Boolean Then
                    ' no conversion needed
                Else
                    ' Any type other than Boolean, CheckState or null throws, for example an
                    ' Integer 1 or the string "True", unless a DataFilter converts it first.
                    Throw New Exception(SR.GetString("LER_Exception_UltraCheckEditor_Invalid_CheckedValue"))
                End If

                ' Since checkedValue member is of type object it will never be null since
                ' it defaults to false. So use this local variable to represent null value
                ' of the checkedValue member.
                Dim value_ As Object = If(TypeOf value Is DBNull OrElse value Is Nothing, DBNull.Value, value)

                ' Mapping examples: True gives Checked, False gives Unchecked, DBNull gives
                ' Indeterminate, and a CheckState is taken as it is.
                Dim checkStateValue As System.Windows.Forms.CheckState
                If TypeOf value Is System.Windows.Forms.CheckState Then
                    checkStateValue = DirectCast(value, System.Windows.Forms.CheckState)
                Else
                    checkStateValue = System.Windows.Forms.CheckState.Indeterminate
                    If TypeOf value_ Is Boolean Then
                        checkStateValue = If(CBool(value_), System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                    End If
                End If

                ' This goes through the CheckState setter, so a BeforeCheckStateChanged handler
                ' can cancel the assignment.
                Me.CheckState = checkStateValue

                ' This re-read of CheckState is how a cancel is detected. If a
                ' BeforeCheckStateChanged handler cancelled, CheckState still holds the old value,
                ' and m_checkedValue stays unchanged with no notification. If the change went
                ' through, this overwrites the True/False/DBNull value the after-change path just
                ' stored, so a CheckState passed in is kept as a CheckState.
                If Me.CheckState = checkStateValue Then
                    Me.m_checkedValue = value_

                    Me.NotifyPropChange(PropertyID.CheckedValue)

                    If Me.UIElement IsNot Nothing Then
                        Me.UIElement.DirtyChildElements()
                    End If
                End If
            End Set
        End Property

#End Region

#Region "CheckAlign"

        ''' <summary>
        ''' Returns or sets the location the checkbox will appear 
        ''' on the control
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        <LocalizedDescription("LD_UltraCheckEditor_P_CheckAlign")>
        <LocalizedCategory("LC_Behavior")>
        <Bindable(False)>
        Public Property CheckAlign As System.Drawing.ContentAlignment
            Get
                Return Me.CheckEditor.CheckAlign
            End Get

            Set(ByVal value As System.Drawing.ContentAlignment)
                Me.CheckEditor.CheckAlign = value
                Me.SynchronizeEditorProperties()
                Me.ControlUIElement.DirtyChildElements(True)
            End Set
        End Property

#End Region

#Region "Style"

        ''' <summary>
        ''' Returns or sets the style of the Editor
        ''' </summary>
        <LocalizedCategory("LC_Behavior")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        <LocalizedDescription("LD_UltraCheckEditor_P_Style")>
        <Bindable(False)>
        Public Property Style As EditCheckStyle
            Get
                Return Me.CheckEditor.Style
            End Get

            Set(ByVal value As EditCheckStyle)
                Me.CheckEditor.Style = value
                Me.SynchronizeEditorProperties()
                Me.ControlUIElement.DirtyChildElements(True)
            End Set
        End Property

#End Region

#Region "Appearance"

        ''' <summary>
        ''' Returns or sets a Control Appearance
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        <LocalizedDescription("LD_UltraCheckEditor_P_Appearance")>
        <LocalizedCategory("LC_Appearance")>
        Public Property Appearance As AppearanceBase
            Get
                ' The holder is created on first read or write and hooked once to
                ' SubObjectPropChangeHandler, so appearance changes reach OnSubObjectPropChanged.
                If Me.appearanceHolder Is Nothing Then
                    Me.appearanceHolder = New AppearanceHolder()
                    AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me.appearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' The value is assigned and notified when there is no holder, no appearance yet,
                ' or a different object. Reassigning the current appearance does nothing.
                If Me.appearanceHolder Is Nothing OrElse Not Me.appearanceHolder.HasAppearance OrElse value IsNot Me.appearanceHolder.Appearance Then
                    If Me.appearanceHolder Is Nothing Then
                        Me.appearanceHolder = New AppearanceHolder()
                        AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    Me.appearanceHolder.Appearance = value
                    Me.NotifyPropChange(CheckEditorPropertyIds.Appearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns True if a Control level Appearance object has been created
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        <Browsable(False)>
        Public ReadOnly Property HasAppearance As Boolean
            Get
                ' This returns False when no holder exists, and unlike reading Appearance it never
                ' creates one.
                Return Me.appearanceHolder IsNot Nothing AndAlso Me.appearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the object has HotTrackingAppearance.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        <Browsable(False)>
        Public ReadOnly Property HasHotTrackingAppearance As Boolean
            Get
                Return Me.CheckEditor.HasHotTrackingAppearance
            End Get
        End Property

        ''' <summary>
        ''' HotTrackingAppearance. Specifies the appearance that's used when the cell is in hot-tracking mode.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        <LocalizedDescription("LD_UltraCheckEditor_P_HotTrackingAppearance")>
        <LocalizedCategory("LC_Appearance")>
        Public Property HotTrackingAppearance As AppearanceBase
            Get
                Return Me.CheckEditor.HotTrackingAppearance
            End Get
            Set(ByVal value As AppearanceBase)
                Me.CheckEditor.HotTrackingAppearance = value
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the transparent color for the images
        ''' </summary>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_UltraTextEditor_P_ImageTransparentColor")>
        Public Property ImageTransparentColor As Color
            Get
                Return Me.transparentColor
            End Get

            Set(ByVal value As Color)
                ' Assigning the current color does nothing: no redraw and no notification.
                If value <> Me.transparentColor Then
                    Me.transparentColor = value

                    Me.ControlUIElement.DirtyChildElements(True)

                    Me.NotifyPropChange(PropertyID.ImageTransparentColor)
                End If
            End Set
        End Property

#Region "CheckedAppearance"

        ''' <summary>
        ''' Returns or sets the checked Appearance
        ''' </summary>
        <LocalizedDescription("LD_UltraCheckEditor_P_CheckedAppearance")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        <LocalizedCategory("LC_Appearance")>
        Public Property CheckedAppearance As AppearanceBase
            Get
                Return Me.CheckEditor.CheckedAppearance
            End Get
            Set(ByVal value As AppearanceBase)
                Me.CheckEditor.CheckedAppearance = value
            End Set
        End Property

#End Region

#Region "IndeterminateAppearance"

        ''' <summary>
        ''' Returns or sets the indeterminate Appearance
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_UltraCheckEditor_P_IndeterminateAppearance")>
        Public Property IndeterminateAppearance As AppearanceBase
            Get
                Return Me.CheckEditor.IndeterminateAppearance
            End Get
            Set(ByVal value As AppearanceBase)
                Me.CheckEditor.IndeterminateAppearance = value
            End Set
        End Property

#End Region

#Region "UseMnemonics"

        ''' <summary>
        ''' Overrides Label's use mnemonics behavior in the same way
        ''' Label does it.  Default is "false".
        ''' </summary>
        <LocalizedCategory("LC_Behavior")>
        <LocalizedDescription("LD_UltraCheckEditor_P_UseMnemonics")>
        Public Property UseMnemonics As Boolean
            Get
                Return Me.m_useMnemonics
            End Get

            Set(ByVal value As Boolean)
                ' Assigning the current value does nothing: no notification and no redraw.
                If value <> Me.m_useMnemonics Then
                    Me.m_useMnemonics = value
                    Me.NotifyPropChange(PropertyID.UseMnemonics)

                    If Me.UIElement IsNot Nothing Then
                        Me.UIElement.DirtyChildElements(True)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Checks whether property has been modified and 
        ''' therefore should be serialized to code.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Function ShouldSerializeUseMnemonics() As Boolean
            ' This is True only when UseMnemonics has been set to True, since the default is
            ' False.
            Return Me.UseMnemonics <> defaultUseMnemonics
        End Function

        ''' <summary>
        ''' Resets the property to its default value
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetUseMnemonics()
            Me.UseMnemonics = defaultUseMnemonics
        End Sub

#End Region

#Region "ButtonStyle"

        ''' <summary>
        ''' The button style of element used to display the editor. When this is set to
        ''' Button then the part of the button that will be displayed without the icon
        ''' will have the button look for inactive borders too. Use ButtonStyleResolved
        ''' property to get the resolved value.
        ''' </summary>
        <DefaultValue(UIElementButtonStyle.Default)>
        <LocalizedDescription("LD_UltraCheckEditor_P_ButtonStyle")>
        <LocalizedCategory("LC_Appearance")>
        Public Property ButtonStyle As UIElementButtonStyle
            Get
                Return Me.m_buttonStyle
            End Get
            Set(ByVal value As UIElementButtonStyle)
                If Me.m_buttonStyle <> value Then
                    Me.m_buttonStyle = value

                    ' Before the handle exists there is nothing on screen to refresh. The property
                    ' change is still notified below.
                    If Me.IsHandleCreated Then
                        Me.UIElement.DirtyChildElements()
                    End If
                    Me.NotifyPropChange(PropertyID.ButtonStyle)
                End If
            End Set
        End Property

        ''' <summary>
        ''' The resolved button style of element used to display the editor. When 
        ''' ButtonStyle is set to Button then the part of the button that will be 
        ''' displayed without the icon will have the button look for inactive borders too.
        ''' </summary>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property ButtonStyleResolved As UIElementButtonStyle
            Get
                ' Default resolves to Button; every other value is used as set.
                Return If(Me.m_buttonStyle = UIElementButtonStyle.Default, UIElementButtonStyle.Button, Me.m_buttonStyle)
            End Get
        End Property

#End Region

#End Region

#Region "ResolveAppearance"

        ''' <summary>
        ''' Converts data to an appearance. Resolves the appearance and propagates the call to the appearanceData object.
        ''' </summary>
        ''' <param name="appearance">The appearance to merge any non-default properties or baseColor settings into.</param>
        ''' <param name="requestedProps">Flags that specify which properties should be retrieved.</param>
        Public Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' The current CheckState selects the state appearance, so outside edit mode the stored
            ' state decides.
            Me.ResolveAppearance(appearance, requestedProps, Me.CheckState)
        End Sub

        ''' <summary>
        ''' Resolves the appearance for the specified check state.
        ''' </summary>
        ''' <param name="appearance"></param>
        ''' <param name="requestedProps"></param>
        ''' <param name="checkState"></param>
        Public Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal checkState As System.Windows.Forms.CheckState)
            ' Take into account the CheckState that's passed into this function.
            ' 
            If requestedProps <> AppearancePropFlags.None AndAlso checkState = System.Windows.Forms.CheckState.Checked AndAlso Me.CheckEditor.HasCheckedAppearance Then
                ' Only one state appearance applies. Checked uses CheckedAppearance, Indeterminate
                ' uses IndeterminateAppearance, and Unchecked uses neither. It is merged ahead of
                ' the control Appearance.
                Me.CheckEditor.CheckedAppearance.MergeData(appearance, requestedProps)
            ElseIf requestedProps <> AppearancePropFlags.None AndAlso checkState = System.Windows.Forms.CheckState.Indeterminate AndAlso Me.CheckEditor.HasIndeterminateAppearance Then
                Me.CheckEditor.IndeterminateAppearance.MergeData(appearance, requestedProps)
            End If

            ' The control-level Appearance is merged after the state appearance, for every check
            ' state.
            If requestedProps <> AppearancePropFlags.None AndAlso Me.HasAppearance Then
                Me.Appearance.MergeData(appearance, requestedProps)
            End If

            ' set default properties if still necessary.

            ' The text vertical alignment defaults to the middle when it
            ' has not been set.
            '
            If (requestedProps And AppearancePropFlags.TextVAlign) > 0 AndAlso False = appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                ' Middle is applied only when the caller requested TextVAlign and no merged
                ' appearance set it.
                appearance.TextVAlign = VAlign.Middle

                ' Remove this prop from the flags that are checked
                ' for default value, as the default value has been set.
                '
                requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Subobject event handler
        ''' </summary>
        Protected ReadOnly Property SubObjectPropChangeHandler As Infragistics.Shared.SubObjectPropChangeEventHandler
            Get
                If Me.m_subObjectPropChangeHandler Is Nothing Then
                    Me.m_subObjectPropChangeHandler = New Infragistics.Shared.SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
                End If

                Return Me.m_subObjectPropChangeHandler
            End Get
        End Property

        ''' <summary>
        ''' Dirties the elements and notifies listeners when the appearance changes.
        ''' </summary>
        Protected Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
            ' Notifications that arrive before the control is created are ignored.
            If Not Me.Created Then
                Return
            End If

            Dim changedPropId As CheckEditorPropertyIds

            ' Only changes from the control Appearance's root are handled. Anything else returns
            ' without dirtying or notifying.
            If Me.HasAppearance AndAlso propChangeInfo.Source Is Me.appearanceHolder.RootAppearance Then
                changedPropId = CheckEditorPropertyIds.Appearance
                Me.ControlUIElement.DirtyChildElements()
            Else
                Return
            End If

            Me.NotifyPropChange(changedPropId, propChangeInfo)
        End Sub

#End Region

#Region "Internal/Private Methods and Properties"

        ' Helper method that synchronizes some properties
        ' from the Checked Editor to the provided editor.
        '
        Friend Sub SynchronizeEditorProperties()
            ' Reading Editor creates the clone if it does not exist yet.
            Dim winCheck As CheckEditor = TryCast(Me.Editor, CheckEditor)
            If winCheck Is Nothing Then
                Return
            End If

            ' Only these three settings are copied to the clone. Text and the appearances are not
            ' copied here.
            winCheck.CheckAlign = Me.CheckEditor.CheckAlign
            winCheck.ThreeState = Me.CheckEditor.ThreeState
            winCheck.Style = Me.CheckEditor.Style
        End Sub

        ' Helper method that actually does the checking
        ' and unchecking of the control
        ' 
        Friend Sub DoCheck()
            ' When ThreeState is not enabled, then the CheckState is Checked or
            ' Unchecked. When the ThreeState is true, then three values possible,
            ' Unchecked, Checked and Indeterminate.
            '
            If Me.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                ' Cycle without ThreeState: Unchecked to Checked to Unchecked. With ThreeState:
                ' Unchecked to Checked to Indeterminate to Unchecked. Every step goes
                ' through the CheckState setter, so it can be cancelled.
                Me.CheckState = System.Windows.Forms.CheckState.Checked
            ElseIf Me.CheckState = System.Windows.Forms.CheckState.Indeterminate Then
                Me.CheckState = System.Windows.Forms.CheckState.Unchecked
            ElseIf Me.ThreeState Then
                Me.CheckState = System.Windows.Forms.CheckState.Indeterminate
            Else
                Me.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If
        End Sub

        ''' <summary>
        ''' Handles the SubObjectPropChanged notification from the check editor.
        ''' </summary>
        Private Sub CheckEditor_OnSubObjectPropChange(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
            If Me.IsHandleCreated Then
                Me.Invalidate()
            End If
        End Sub

#End Region

#Region "Events"

        ''' <summary>
        ''' Occurs before the state of a control is changed to or from the Checked state. The Cancel property of the EventArgs object passed to this event can be used to cancel the operation.
        ''' The sender is the instance of the ultracheckbox control.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The Cancel property of the EventArgs object passed to this event can be used to cancel the operation.</p>
        ''' <p class="note"><b>Note: </b>When code changes occur e.Sender is the instance of the ultracheckbox control.</p> 
        ''' </remarks>
        <LocalizedDescription("LD_UltraCheckEditor_E_BeforeCheckStateChanged")>
        Public Event BeforeCheckStateChanged As CheckEditor.BeforeCheckStateChangedHandler

        ''' <summary>
        ''' Occurs after the state of a button control has been changed to or from the Checked state.
        ''' The sender is the instance of the ultracheckbox control.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">When code changes occur e.Sender is the instance of the ultracheckbox control.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraCheckEditor_E_AfterCheckStateChanged")>
        Public Event AfterCheckStateChanged As CheckEditor.AfterCheckStateChangedHandler

        ''' <summary>
        ''' Occurs when the check state is being validated.
        ''' The sender is the instance of the ultracheckbox control.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">When code validate occur e.Sender is the instance of the ultracheckbox control.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraCheckEditor_E_ValidateCheckState")>
        Public Event ValidateCheckState As CheckEditor.ValidateCheckStateHandler

        ''' <summary>
        ''' Event is invoked when the Check property has changed.
        ''' For more specific check state changes use the AfterCheckStateChanged and/or CheckStateChanged events. 
        ''' </summary>
        <LocalizedDescription("LD_UltraCheckEditor_E_CheckedChanged")>
        Public Event CheckedChanged As System.EventHandler

        ''' <summary>
        ''' Event is invoked when the CheckedValue property has changed.
        ''' </summary>
        <LocalizedDescription("LD_UltraCheckEditor_E_CheckedValueChanged")>
        Public Event CheckedValueChanged As System.EventHandler

        ''' <summary>
        ''' Fires after the CheckState property has been changed.
        ''' </summary>
        <LocalizedDescription("LD_UltraCheckEditor_E_AfterCheckStateChanged")>
        Public Event CheckStateChanged As System.EventHandler

        ''' <summary>
        ''' Fires the CheckStateChanged event.
        ''' </summary>
        Protected Friend Sub OnCheckStateChanged()
            RaiseEvent CheckStateChanged(Me, New EventArgs())
        End Sub

        ''' <summary>
        ''' Fires the CheckedChanged event. Called whenever the check state changes and the Checked value has changed.
        ''' </summary>
        Protected Friend Sub OnCheckedChanged()
            RaiseEvent CheckedChanged(Me, New EventArgs())
        End Sub

        ''' <summary>
        ''' Notification when the CheckedValue changes.
        ''' </summary>
        Protected Overridable Sub OnCheckedValueChanged()
            RaiseEvent CheckedValueChanged(Me, New EventArgs())
        End Sub

        ''' <summary>
        ''' The same CancelEventArgs is passed on, so a handler that cancels here also cancels the
        ''' inner editor's change. Only the sender is replaced with this control.
        ''' </summary>
        Private Sub CheckEditor_BeforeCheckChanged(ByVal sender As Object, ByVal e As CancelEventArgs)
            RaiseEvent BeforeCheckStateChanged(Me, e)
        End Sub

        Private Sub AfterCheckChangedHelper(ByVal newVal As System.Windows.Forms.CheckState, ByVal e As System.EventArgs)
            ' Need to synchronize the checkstates when we get this
            ' event
            Me.m_checkState = newVal

            ' m_checkState is stored before raising, so AfterCheckStateChanged handlers that read
            ' CheckState outside edit mode see the new value.
            RaiseEvent AfterCheckStateChanged(Me, e)

            Me.OnCheckStateChanged()

            ' This compares against the Checked value recorded on the previous pass. Indeterminate
            ' counts as checked, so Checked to Indeterminate raises no CheckedChanged, while
            ' Indeterminate to Unchecked does.
            If Me.lastCheckedValue <> Me.Checked Then
                ' This vaue can oscillate back and forth because the user
                ' changed the state therefore setting it to perhaps the opposite
                ' of what the code wanted.  In this case, we still 
                ' need to notify the CheckedChanged event
                Me.OnCheckedChanged()
            End If
            ' The value is recorded after the event, so the next change is compared against this
            ' state.
            Me.lastCheckedValue = Me.Checked

            ' Synchronize the CheckedValue immediately.
            '
            Dim newCheckState As System.Windows.Forms.CheckState = Me.CheckState

            ' Indeterminate maps to DBNull, Checked to True and Unchecked to False. This is the
            ' reverse of the mapping in the CheckedValue setter.
            If newCheckState = System.Windows.Forms.CheckState.Indeterminate Then
                Me.m_checkedValue = DBNull.Value
            Else
                Me.m_checkedValue = If(newCheckState = System.Windows.Forms.CheckState.Checked, True, False)
            End If

            ' This is raised on every pass through the helper, even when the derived value equals
            ' the previous one.
            Me.OnCheckedValueChanged()
        End Sub

        Private Sub CheckEditor_AfterCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' The change happened in the inner editor, so its state is the new value to store.
            Me.AfterCheckChangedHelper(Me.CheckEditor.CheckState, e)
        End Sub

        Private Sub CheckEditor_ValidateCheckState(ByVal sender As Object, ByVal e As ValidateCheckStateEventArgs)
            ' The event args are shared with the inner editor; only the sender becomes this
            ' control.
            RaiseEvent ValidateCheckState(Me, e)
        End Sub

#End Region

#Region "Serialization Routines"

        ''' <summary>
        ''' Checks if a property needs to be serialized.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Function ShouldSerializeCheckState() As Boolean
            ' This reads CheckState, so during an edit session it reflects the inner editor's live
            ' state.
            Return Me.CheckState <> defaultCheckState
        End Function

        ''' <summary>
        ''' Checks if a property needs to be serialized.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Function ShouldSerializeCheckAlign() As Boolean
            Return Me.CheckAlign <> defaultCheckAlign
        End Function

        ''' <summary>
        ''' Checks if a property needs to be serialized.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Function ShouldSerializeStyle() As Boolean
            Return Me.Style <> defaultStyle
        End Function

        ''' <summary>
        ''' Checks if a property needs to be serialized.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Function ShouldSerializeAppearance() As Boolean
            Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
        End Function

        ' Check if HotTrackingAppearance has been modified and if so, it should be serialized.
        '
        ''' <summary>
        ''' Checks if a property needs to be serialized.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Function ShouldSerializeHotTrackingAppearance() As Boolean
            Return Me.CheckEditor.ShouldSerializeHotTrackingAppearance()
        End Function

        ''' <summary>
        ''' Checks if a property needs to be serialized.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Function ShouldSerializeCheckedAppearance() As Boolean
            Return Me.CheckEditor.ShouldSerializeCheckedAppearance()
        End Function

        ''' <summary>
        ''' Checks if a property needs to be serialized.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Function ShouldSerializeIndeterminateAppearance() As Boolean
            Return Me.CheckEditor.ShouldSerializeIndeterminateAppearance()
        End Function

        ''' <summary>
        ''' Resets property to its default value
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetCheckState()
            Me.CheckState = defaultCheckState
        End Sub

        ''' <summary>
        ''' Resets property to its default value
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetCheckAlign()
            Me.CheckAlign = defaultCheckAlign
        End Sub

        ''' <summary>
        ''' Checks if a property needs to be serialized.
        ''' </summary>
        Protected Function ShouldSerializeImageTransparentColor() As Boolean
            ' The value is compared with Color.Transparent, the same value
            ' ResetImageTransparentColor restores.
            Return Me.transparentColor <> Color.Transparent
        End Function

        ''' <summary>
        ''' Resets property to its default value
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetImageTransparentColor()
            ' default to transparent
            '
            Me.transparentColor = Color.Transparent
            Me.ControlUIElement.DirtyChildElements()
        End Sub

        ''' <summary>
        ''' Resets property to its default value
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetChecked()
            Me.Checked = defaultChecked
        End Sub

        ''' <summary>
        ''' Resets property to its default value
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetStyle()
            Me.Style = defaultStyle
        End Sub

        ''' <summary>
        ''' Resets property to its default value
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetThreeState()
            Me.ThreeState = defaultThreeState
        End Sub

        ''' <summary>
        ''' Resets property to its default value
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetAppearance()
            ' With no appearance there is nothing to reset, and no holder is created.
            If Me.HasAppearance Then
                Me.appearanceHolder.Reset()
                Me.NotifyPropChange(CheckEditorPropertyIds.Appearance)
                Me.Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' Resets property to its default value
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetCheckedAppearance()
            Me.CheckEditor.ResetCheckedAppearance()
        End Sub

        ''' <summary>
        ''' Resets property to its default value
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetHotTrackingAppearance()
            Me.CheckEditor.ResetHotTrackingAppearance()
        End Sub

        ''' <summary>
        '''  Resets IndeterminateAppearance property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetIndeterminateAppearance()
            Me.CheckEditor.ResetIndeterminateAppearance()
        End Sub

#End Region

#Region "IsInputKey override"

        ''' <summary>
        ''' Returns true if the passed in key is an input key. Input keys
        ''' are processed by the elements within this control. Otherwise 
        ''' Keys not marked as input keys are intercepted and provided to
        ''' the parent controls to process as accelerators.
        ''' </summary>
        ''' <param name="keyData">A key value to test.</param>
        ''' <returns>True if the specified key is an input key</returns>
        Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
            ' Delegate the IsInputKey to the inner editor.
            '
            Return Me.CheckEditor.IsInputKey(keyData)
        End Function

#End Region

#Region "IUltraLicensedComponent Members"

        ''' <summary>
        ''' Design-time property that shows the About dialog.
        ''' </summary>
        <LocalizedCategory("LC_Design")>
        <ParenthesizePropertyName(True)>
        <Editor(GetType(Infragistics.Shared.AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor))>
        <DesignOnly(True)>
        <LocalizedDescription("LD_UltraCheckEditor_P_About")>
        <EditorBrowsable(EditorBrowsableState.Never)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property About As Object
            Get
                ' The property has no value; the attached editor opens the About dialog at design
                ' time.
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' This is a private implementation, reachable only through IUltraLicensedComponent.
        ''' </summary>
        Private ReadOnly Property License As Infragistics.Shared.UltraLicense Implements Infragistics.Shared.IUltraLicensedComponent.License
            Get
                Return Me.m_license
            End Get
        End Property

#End Region

#Region "OnKeyUp"

        ''' <summary>
        ''' Overriden. Called when a key is released. We are overriding this to be able to
        ''' raise key events on the owner.
        ''' </summary>
        ''' <param name="e"></param>
        Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
            MyBase.OnKeyUp(e)

            ' Raise KeyUp on the owner info if the inner editor handles the key.
            '
            If Me.CheckEditor.IsInputKey(e.KeyData) Then
                ' Only keys the inner editor treats as input are forwarded to OwnerInfo, matching
                ' IsInputKey.
                Me.OwnerInfo.RaiseKeyUp(e)
            End If
        End Sub

#End Region

#Region "Unsupported Properties"

        ''' <summary>
        ''' Returns or sets the foreground color of the control.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        <Browsable(False)>
        Public Overrides Property ForeColor As System.Drawing.Color
            Get
                ' Hidden from browsing but still passed through to the base control.
                Return MyBase.ForeColor
            End Get
            Set(ByVal value As System.Drawing.Color)
                MyBase.ForeColor = value
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the font for the text displayed in the control.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        <Browsable(False)>
        Public Overrides Property Font As Font
            Get
                Return MyBase.Font
            End Get
            Set(ByVal value As Font)
                MyBase.Font = value
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced)>
        <Browsable(False)>
        Public Overrides Property BackgroundImage As System.Drawing.Image
            Get
                Return MyBase.BackgroundImage
            End Get

            Set(ByVal value As System.Drawing.Image)
                MyBase.BackgroundImage = value
            End Set
        End Property

#End Region

#Region "DefaultSize"

        ''' <summary>
        ''' Returns the default size for the control.
        ''' </summary>
        Protected Overrides ReadOnly Property DefaultSize As Size
            Get
                ' 120 wide by 20 high.
                Return New Size(defaultControlWidth, defaultControlHeight)
            End Get
        End Property

#End Region

#Region "UIElement"

        ''' <summary>
        ''' Gets the main element of the control.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property UIElement As Infragistics.Win.UIElement
            Get
                Return Me.ControlUIElement
            End Get
        End Property

#End Region

#Region "CreateAccessibilityInstance"

        ''' <summary>
        ''' Overriden. Returns the accessibility object for this control.
        ''' </summary>
        ''' <returns>Accessibility object for this control.</returns>
        Protected Overrides Function CreateAccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Return New UltraCheckEditorAccessibleObject(Me)
        End Function

#End Region

#Region "Class UltraCheckEditorAccessibleObject"

        ''' <summary>
        ''' Accessibility object for the UltraCheckEditor control.
        ''' </summary>
        Protected Class UltraCheckEditorAccessibleObject
            Inherits System.Windows.Forms.Control.ControlAccessibleObject

#Region "Member Variables"

            Private editor As System.Windows.Forms.AccessibleObject = Nothing

#End Region

#Region "Constructor"

            Public Sub New(ByVal ownerControl As UltraCheckEditor)
                MyBase.New(ownerControl)
            End Sub

#End Region

#Region "Base Overrides"

#Region "Role"

            ''' <summary>
            ''' Overriden. Returns the role of the control.
            ''' </summary>
            Public Overrides ReadOnly Property Role As System.Windows.Forms.AccessibleRole
                Get
                    ' An AccessibleRole set on the control wins; otherwise the role is
                    ' CheckButton.
                    If System.Windows.Forms.AccessibleRole.Default <> Me.Owner.AccessibleRole Then
                        Return Me.Owner.AccessibleRole
                    End If

                    Return System.Windows.Forms.AccessibleRole.CheckButton
                End Get
            End Property

#End Region

#Region "GetChild"

            ' Provide accessibility for the internal editor.
            '
            ''' <summary>
            ''' Overridden. Returns the child accessibility objects.
            ''' </summary>
            ''' <param name="index"></param>
            ''' <returns></returns>
            Public Overrides Function GetChild(ByVal index As Integer) As System.Windows.Forms.AccessibleObject
                ' Index 0 is the inner editor's accessible object, created on first request and
                ' cached. Other indexes go to the base.
                If 0 = index Then
                    If Me.editor Is Nothing Then
                        Me.editor = DirectCast(Me.Owner, UltraCheckEditor).CheckEditor.CreateAccessibilityInstance(Me, DirectCast(Me.Owner, UltraCheckEditor).OwnerInfo, Me.Owner)
                    End If

                    Return Me.editor
                End If

                Return MyBase.GetChild(index)
            End Function

            ' Provide accessibility for the internal editor.
            '
            ''' <summary>
            ''' Overridden. Returns number of child accessibility objects.
            ''' </summary>
            ''' <returns></returns>
            Public Overrides Function GetChildCount() As Integer
                ' There is always exactly one child, the inner editor.
                Return 1
            End Function

#End Region

#Region "State"

            ''' <summary>
            ''' Overriden. Returns the state of the control.
            ''' </summary>
            Public Overrides ReadOnly Property State As System.Windows.Forms.AccessibleStates
                Get
                    Dim states As System.Windows.Forms.AccessibleStates = MyBase.State

                    ' Unchecked adds no flag; the base states are kept in every case.
                    Select Case DirectCast(Me.Owner, UltraCheckEditor).CheckState
                        Case System.Windows.Forms.CheckState.Checked
                            states = states Or System.Windows.Forms.AccessibleStates.Checked
                        Case System.Windows.Forms.CheckState.Indeterminate
                            states = states Or System.Windows.Forms.AccessibleStates.Indeterminate
                    End Select

                    Return states
                End Get
            End Property

#End Region

#Region "GetFocused"

            ''' <summary>
            ''' Overriden. Returns the child accessibility object that has the focus.
            ''' </summary>
            ''' <returns></returns>
            Public Overrides Function GetFocused() As System.Windows.Forms.AccessibleObject
                ' The focus query goes to the editor child, which is created if needed.
                Return Me.GetChild(0).GetFocused()
            End Function

#End Region

#Region "Name"

            ''' <summary>
            ''' Overriden. Returns or sets the name of the control.
            ''' </summary>
            Public Overrides Property Name As String
                Get
                    Dim accessibleName As String = MyBase.Name

                    ' The editor child's name is used only when the base returns Nothing. An empty
                    ' string is kept as it is.
                    If accessibleName Is Nothing Then
                        accessibleName = Me.GetChild(0).Name
                    End If

                    Return accessibleName
                End Get
                Set(ByVal value As String)
                    MyBase.Name = value
                End Set
            End Property

#End Region

#End Region

        End Class

#End Region

#Region "EditorAccessibleEventOccurred"

        ''' <summary>
        ''' Called when accessibility event occurs on the editor.
        ''' </summary>
        ''' <param name="eventId"></param>
        Protected Friend Overridable Sub OnEditorAccessibleEventOccurred(ByVal eventId As System.Windows.Forms.AccessibleEvents)
            ' Without a handle there are no clients to notify.
            If Not Me.IsHandleCreated Then
                Return
            End If

            ' Only Reorder and ValueChange are forwarded; every other event is dropped.
            If System.Windows.Forms.AccessibleEvents.Reorder = eventId OrElse System.Windows.Forms.AccessibleEvents.ValueChange = eventId Then
                Me.AccessibilityNotifyClients(eventId, -1)

                ' Also notify a state change.
                '
                If System.Windows.Forms.AccessibleEvents.ValueChange = eventId Then
                    ' A value change also alters the Checked or Indeterminate flags reported by
                    ' State, so clients are told of a state change as well.
                    Me.AccessibilityNotifyClients(System.Windows.Forms.AccessibleEvents.StateChange, -1)
                End If
            End If
        End Sub

#End Region

#Region "DataFilter"

        ''' <summary>
        ''' Returns or sets an interface that allows data to be converted for a control when it is synchronized with its data source.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <DefaultValue(CType(Nothing, String))>
        Public Property DataFilter As IEditorDataFilter
            Get
                ' The filter is read from the cloned editor. The setter writes both editors, so
                ' they agree unless one is changed directly.
                Dim ef As IEditorDataFilter = Me.Editor.DataFilter
                Return ef
            End Get
            Set(ByVal value As IEditorDataFilter)
                ' Since ValueEditor calls ValueDataFilter enumerator to apply
                ' filters, set the filter in the editor.
                '
                Me.Editor.DataFilter = value

                ' Now set the filter in the checkeditor.
                Me.CheckEditor.DataFilter = value
            End Set
        End Property

#End Region

#Region "IsEnteringEditMode"

        Friend ReadOnly Property IsEnteringEditMode As Boolean
            Get
                Return Me.m_isEnteringEditMode
            End Get
        End Property

        Private Sub CheckEditor_BeforeEnterEditMode(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
            ' The flag is set only when the entry is not cancelled. It is cleared again in
            ' AfterEnterEditMode, so it is True only between the two events.
            Me.m_isEnteringEditMode = Not e.Cancel
        End Sub

        Private Sub CheckEditor_AfterEnterEditMode(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.m_isEnteringEditMode = False
        End Sub

        Private m_isEnteringEditMode As Boolean = False

#End Region

    End Class

End Namespace
