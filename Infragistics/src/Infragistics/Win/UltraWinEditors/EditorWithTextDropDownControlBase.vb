' Builds a base Windows Forms control that hosts a text editor with a drop-down button. The
' constructor hooks the hosted editor's selection and drop-down events to cached handler
' delegates, which re-raise them from the control. Gaining focus or Enter puts the editor into
' edit mode through the text/drop-down element found under the control's main element. Leave, or
' Tab, takes it out of edit mode unless AlwaysInEditMode is set.
' EditorWithTextDropDownControlUIElementBase is that main element: each layout rebuilds its one
' child, the editor's embeddable element, and uses ShouldDisplayDropdown to decide whether the
' drop-down button is included. Button colours and alignments come from ResolveButtonAppearance,
' which fills any property still unset with system defaults.
Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Infragistics.Win
Imports Infragistics.Win.UIElementBorderStyle
Imports System.Drawing


	Namespace Infragistics.Win.UltraWinEditors
	#Region "EditorWithTextDropDownControlBase"

	''' <summary>
	''' MustInherit base for drop-down editor controls. Derived classes give Value a stronger type
	''' by overriding InternalGetValue and InternalSetValue, which this base leaves returning False.
	''' </summary>
	Public MustInherit Class EditorWithTextDropDownControlBase
		Inherits TextEditorControlBase
		Implements IProvidesEmbeddableEditor

#Region "Constants"

		Private Const defaultBorderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
		Private Const defaultMaxLength As Integer = 32767
		''' <summary>
		''' These defaults are what the Reset methods restore and what the ShouldSerialize methods
		''' compare against, so the field initializers below must stay equal to them.
		''' </summary>
		Private Const defaultDropDownButtonAlignment As ButtonAlignment = ButtonAlignment.Right
		Private Const defaultDropDownListAlignment As DropDownListAlignment = DropDownListAlignment.Left
		Private Const defaultDropDownButtonDisplayStyle As ButtonDisplayStyle = ButtonDisplayStyle.Always
		Private Const defaultDropDownStyle As Infragistics.Win.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
		Private Const defaultButtonStyle As UIElementButtonStyle = UIElementButtonStyle.Default
		Private Const defaultDisplayStyle As EmbeddableElementDisplayStyle = EmbeddableElementDisplayStyle.Standard
		Private Const defaultAlwaysInEditMode As Boolean = False
		Private Const defaultNullable As Boolean = False

        ''' <summary>
        ''' DefaultSize uses these, giving a new control a 144 by 21 pixel size.
        ''' </summary>
        Friend Shared ReadOnly defaultDropDownBasedControlWidth As Integer = 144
        Friend Shared ReadOnly defaultDropDownBasedControlHeight As Integer = 21

#End Region ' Constants

#Region "Private Members"

		''' <summary>
		''' Created lazily by the ButtonAppearance getter or setter. Nothing here is what makes
		''' HasButtonAppearance return False.
		''' </summary>
		Private buttonAppearanceHolder As AppearanceHolder = Nothing
		''' <summary>
		''' Start at the same values as the matching default constants, so a new control serializes
		''' none of these properties.
		''' </summary>
		Private dropDownButtonAlignmentValue As ButtonAlignment = ButtonAlignment.Right
		Private dropDownButtonDisplayStyleValue As ButtonDisplayStyle = ButtonDisplayStyle.Always
		Private dropDownStyleValue As Infragistics.Win.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
		Private buttonStyleValue As UIElementButtonStyle = UIElementButtonStyle.Default

#End Region ' Private Members

#Region "Public Events"

		''' <summary>
		''' Raised by FireSelectionChangeCommitted, which OnSelectionChangeCommitted calls; the
		''' constructor below does not hook this one to the editor.
		''' </summary>
		<LocalizedDescription("LD_UltraComboEditor_E_SelectionChangeCommitted")> _
		Public Event SelectionChangeCommitted As EventHandler

		<LocalizedDescription("LD_UltraComboEditor_E_SelectionChanged")> _
		Public Event SelectionChanged As EventHandler

		''' <summary>
		''' The CancelEventArgs the editor raised is passed through OnBeforeDropDown and
		''' FireBeforeDropDown unchanged, so a Cancel set by a handler here lands on the editor's
		''' own args object.
		''' </summary>
		<LocalizedDescription("LD_UltraComboEditor_E_BeforeDropDown")> _
		Public Event BeforeDropDown As CancelEventHandler

		<LocalizedDescription("LD_UltraComboEditor_E_AfterDropDown")> _
		Public Event AfterDropDown As EventHandler

		<LocalizedDescription("LD_UltraComboEditor_E_AfterCloseUp")> _
		Public Event AfterCloseUp As EventHandler

#End Region ' Public Events


#Region "Constructor"

		Protected Sub New()
			MyBase.New()

			' Lets the control raise standard Click events.
			Me.SetStyle(ControlStyles.StandardClick, True)

			' Each property returns a delegate created once and cached, so all reads return the
			' same instance for these subscriptions.
			AddHandler Me.ControlEditor.SelectionChanged, Me.SelectionChangedEventHandler
			AddHandler Me.ControlEditor.BeforeDropDown, Me.BeforeDropDownEventHandler
			AddHandler Me.ControlEditor.AfterCloseUp, Me.AfterCloseUpEventHandler
			AddHandler Me.ControlEditor.AfterDropDown, Me.AfterDropDownEventHandler

		End Sub 'New

#End Region ' Constructor

#Region "Base Class Overrides"

#Region "Protected"

		''' <summary>
		''' Creates the main element on first access. Dispose, the property setters and OnEnter all
		''' go through this getter, so none of them sees Nothing.
		''' </summary>
		Protected Overrides ReadOnly Property ControlUIElement() As Infragistics.Win.ControlUIElementBase
			Get

				If Me.mainElement Is Nothing Then
					mainElement = New EditorWithTextDropDownControlUIElementBase(Me)
				End If

				Return TryCast(Me.mainElement, Infragistics.Win.ControlUIElementBase)

			End Get
		End Property

		''' <summary>
		''' Only an explicit dispose tears down the main element before the base dispose; a
		''' finalizer call returns at once. The getter creates an element if none exists yet, so the
		''' Disposed check always has an object to test.
		''' </summary>
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)

			If Not disposing Then
				Return
			End If

			If Not Me.ControlUIElement.Disposed Then
				Me.ControlUIElement.Dispose()
			End If

			MyBase.Dispose(disposing)

		End Sub

		''' <summary>
		''' Claims F4, Escape, Tab and Shift+Tab as input keys so they reach OnEditorKeyDown instead
		''' of being used for dialog navigation. Every other key is left to the hosted editor to
		''' decide.
		''' </summary>
		Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
			If keyData = Keys.F4 OrElse keyData = Keys.Escape OrElse keyData = Keys.Tab OrElse keyData = (Keys.Shift Or Keys.Tab) Then
				Return True
			Else
				Return Me.ControlEditor.IsInputKey(keyData)
			End If
		End Function

		''' <summary>
		''' Characters typed with Alt held are refused, leaving them to mnemonic processing; every
		''' other character counts as input.
		''' </summary>
		Protected Overrides Function IsInputChar(ByVal charCode As Char) As Boolean
			If (System.Windows.Forms.Control.ModifierKeys And Keys.Alt) = Keys.Alt Then
				Return False
			End If

			Return True
		End Function

		''' <summary>
		''' Puts the editor into edit mode on the embeddable element and then passes focus to the
		''' editor. dontEnterEditModeOnFocus is raised while a Tab moves focus on a user control,
		''' and then this step is skipped.
		''' </summary>
		Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
			MyBase.OnGotFocus(e)

			If Me.dontEnterEditModeOnFocus Then
				Return
			End If

			If Not Me.ControlEditor.IsInEditMode Then
				' GetControlUIElement is called here where OnEnter uses ControlUIElement; when no
				' embeddable element exists yet, edit mode is simply not entered.
				Dim textDropDownElement As EditorWithTextAndDropDownUIElementBase = TryCast(Me.GetControlUIElement().GetDescendant(GetType(EditorWithTextAndDropDownUIElementBase)), EditorWithTextAndDropDownUIElementBase)

				If textDropDownElement IsNot Nothing Then
					Me.ControlEditor.EnterEditMode(textDropDownElement)
				End If

			End If

			' If the editor is in edit mode but refuses focus, edit mode is ended so the editor is
			' not left editing without focus.
			If Me.ControlEditor.IsInEditMode AndAlso Me.ControlEditor.CanFocus Then
				If Not Me.ControlEditor.Focus() Then
					Me.ControlEditor.ExitEditMode(True, True)
				End If
			End If
		End Sub 'OnGotFocus

		''' <summary>
		''' Dirties and re-verifies the child elements first so the embeddable element exists before
		''' edit mode is entered. Skipped during the Tab-on-user-control focus shift.
		''' </summary>
		Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
			MyBase.OnEnter(e)

			If Me.dontEnterEditModeOnFocus Then
				Return
			End If

			Me.ControlUIElement.DirtyChildElements(True)
			Me.ControlUIElement.VerifyChildElements(True)

			' If verifying still produced no children, Update forces pending painting to run now.
			If Me.ControlUIElement.ChildElements.Count = 0 Then
				Me.Update()
			End If

			Dim textDropDownElement As EditorWithTextAndDropDownUIElementBase = TryCast(Me.ControlUIElement.GetDescendant(GetType(EditorWithTextAndDropDownUIElementBase)), EditorWithTextAndDropDownUIElementBase)

			If textDropDownElement IsNot Nothing AndAlso Not Me.ControlEditor.IsInEditMode Then
				Me.ControlEditor.EnterEditMode(textDropDownElement)
			End If
		End Sub 'OnEnter

		''' <summary>
		''' Leaves edit mode before the base Leave logic runs unless AlwaysInEditMode keeps the
		''' editor active. The relayout lets ShouldDisplayDropdown re-evaluate the button once focus
		''' is gone.
		''' </summary>
		Protected Overrides Sub OnLeave(ByVal e As EventArgs)
			If Me.ControlEditor.IsInEditMode AndAlso Not Me.AlwaysInEditMode Then
				Me.ControlEditor.ExitEditMode(True, True)
			End If

			Me.ControlUIElement.DirtyChildElements(True)

			MyBase.OnLeave(e)
		End Sub

		Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
			MyBase.OnKeyDown(e)

			If e.Handled Then
				Return
			End If
		End Sub 'OnKeyDown

		Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
			MyBase.OnKeyPress(e)

			If e.Handled Then
				Return
			End If
		End Sub

		<Browsable(False)> _
		Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
			Get
				Return New System.Drawing.Size(defaultDropDownBasedControlWidth, defaultDropDownBasedControlHeight)
			End Get
		End Property

#End Region ' Protected

#End Region ' Base Class Overrides

#Region "Public Methods"

		''' <summary>
		''' Focusing is what enters edit mode (OnGotFocus and OnEnter), so focus comes first. The
		''' call returns False when edit mode was not reached, for example when no embeddable
		''' element was found, and otherwise returns the editor's own result.
		''' </summary>
		Public Function DropDown() As Boolean
			Me.Focus()

			If Not (Me.ControlEditor.IsInEditMode) Then ' DropDown() requires that it be in EditMode
				Return False
			End If

			Return Me.ControlEditor.DropDown()
		End Function 'Dropdown

		''' <summary>
		''' Does nothing when the editor is not in edit mode.
		''' </summary>
		Public Sub CloseUp()
			If Not (Me.ControlEditor.IsInEditMode) Then ' CloseUp() requires that it be in EditMode
				Return
			End If
			Me.ControlEditor.CloseUp()
		End Sub 'CloseUp

#End Region ' Public Methods

#Region "Public Properties"

#Region "Value"
		<Browsable(False)> _
		<Bindable(True)> _
		<LocalizedCategory("LC_Data")> _
		<LocalizedDescription("LD_EditorWithTextDropDownControlBase_P_Value")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Overrides Property Value() As Object
			Get
				' Lookup order: a derived InternalGetValue override, then Nothing for an empty
				' Text when Nullable, then the Text string. Example: with Nullable True and Text
				' "" the getter returns Nothing; with Nullable False it returns "".
				Dim val As Object = Nothing
				Dim valueWasSet As Boolean = Me.InternalGetValue(val)

				If valueWasSet Then
					Return val
				ElseIf Me.Nullable AndAlso Me.Text.Length = 0 Then
					Return Nothing
				Else
					Return Me.Text
				End If
			End Get
			Set(ByVal Value As Object)
				' When no derived override handles the value, it is turned into text with the
				' editor's DataValueToText; Nothing and DBNull both give String.Empty.
				Dim valueWasSet As Boolean = Me.InternalSetValue(Value)
				If Not valueWasSet Then
					If Value IsNot Nothing AndAlso Value IsNot System.DBNull.Value Then
						Me.Text = Me.ControlEditor.DataValueToText(Value, Me.Owner, Nothing)
					Else
						Me.Text = String.Empty
					End If
				End If

				' Always non-Nothing, because the getter creates the element, so the relayout and
				' the change notification run on every set.
				If Me.ControlUIElement IsNot Nothing Then
					Me.ControlUIElement.DirtyChildElements()
				End If

				NotifyPropChange(PropertyID.Value)
			End Set
		End Property
#End Region ' Value

#Region "Text"

		''' <summary>
		''' Hidden from the designer and from IntelliSense. Handlers are stored on the base
		''' TextChanged event, so they run when the base class raises it, as OnValueChanged does
		''' through MyBase.OnTextChanged.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		<Browsable(False)> _
		Public Shadows Custom Event TextChanged As EventHandler
			AddHandler(ByVal value As EventHandler)
				AddHandler MyBase.TextChanged, value
			End AddHandler
			RemoveHandler(ByVal value As EventHandler)
				RemoveHandler MyBase.TextChanged, value
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
			End RaiseEvent
		End Event


#End Region ' Text

#Region "DropDownButtonDisplayStyle"

		<LocalizedDescription("LD_UltraComboEditor_P_ButtonDisplayStyle")> _
		<LocalizedCategory("LC_Appearance")> _
		Public Property DropDownButtonDisplayStyle() As ButtonDisplayStyle
			Get
				Return Me.dropDownButtonDisplayStyleValue
			End Get
			Set(ByVal value As ButtonDisplayStyle)
				' Only the value Never removes the button from the internal and external editors.
				' Any other value includes it here, and the final choice for the control's own
				' editor is made at layout time by ShouldDisplayDropdown.
				If Me.dropDownButtonDisplayStyleValue <> value Then
					Me.dropDownButtonDisplayStyleValue = value

					' Propagate the ButtonDisplayStyle
					If Me.HasInternalEditor Then
						CType(Me.InternalEditor, EditorWithTextAndDropDownBase).IncludeDropDownButton = Not value = ButtonDisplayStyle.Never
					End If
					If Me.HasExternalEditor Then
						CType(Me.ExternalEditor, EditorWithTextAndDropDownBase).IncludeDropDownButton = Not value = ButtonDisplayStyle.Never
					End If

					Me.ControlUIElement.DirtyChildElements(True)
					Me.NotifyPropChange(PropertyID.DropDownButtonDisplayStyle)
				End If
			End Set
		End Property

#End Region ' DropDownButtonDisplayStyle

#Region "ButtonStyle"
		''' <summary>
		''' Default is treated as Button3D through ButtonStyleResolved.
		''' </summary>
		<LocalizedDescription("LD_UltraComboEditor_P_ButtonStyle")> _
		<LocalizedCategory("LC_Appearance")> _
		Public Property ButtonStyle() As UIElementButtonStyle
			Get
				Return Me.buttonStyleValue
			End Get
			Set(ByVal value As UIElementButtonStyle)
				If Me.buttonStyleValue <> value Then
					Me.buttonStyleValue = value
					Me.ControlUIElement.DirtyChildElements(True)
					Me.NotifyPropChange(PropertyID.ButtonStyle)
				End If
			End Set
		End Property

#End Region ' ButtonStyle

#Region "DropDownButtonAlignment"

		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_UltraComboEditor_P_ButtonAlignment")> _
		Public Property DropDownButtonAlignment() As Infragistics.Win.ButtonAlignment
			Get
				Return Me.dropDownButtonAlignmentValue
			End Get
			Set(ByVal value As Infragistics.Win.ButtonAlignment)
				' Pushed to both ControlEditor and ProvidedEditor. Both must be
				' EditorWithTextAndDropDownBase instances for the CType casts to succeed.
				If Me.dropDownButtonAlignmentValue <> value Then
					Me.dropDownButtonAlignmentValue = value
					CType(Me.ControlEditor, EditorWithTextAndDropDownBase).ButtonAlignment = value
					CType(Me.ProvidedEditor, EditorWithTextAndDropDownBase).ButtonAlignment = value
					Me.ControlUIElement.DirtyChildElements(True)
					Me.NotifyPropChange(PropertyID.DropDownButtonAlignment)
				End If
			End Set
		End Property

#End Region ' DropDownButtonAlignment

#Region "DropDownStyle"


		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_UltraComboEditor_P_DropDownStyle")> _
		Public Overridable Property DropDownStyle() As Infragistics.Win.DropDownStyle
			Get
				Return dropDownStyleValue
			End Get

			Set(ByVal value As Infragistics.Win.DropDownStyle)
				' Only stores the value and relayouts the children; derived classes may override
				' the property to act on the style.
				If dropDownStyleValue <> value Then
					dropDownStyleValue = value
					Me.ControlUIElement.DirtyChildElements(True)

					Me.NotifyPropChange(PropertyID.DropDownStyle)
				End If
			End Set
		End Property

#End Region ' DropDownStyle

#Region "ButtonAppearance"

		<LocalizedDescription("LD_UltraComboEditor_P_ButtonAppearance")> _
		<LocalizedCategory("LC_Appearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property ButtonAppearance() As AppearanceBase
			Get
				' Reading the property creates the holder and subscribes it to
				' SubObjectPropChangeHandler, so changes made inside the appearance reach the
				' control. Simply reading it therefore makes HasButtonAppearance True.
				If Me.buttonAppearanceHolder Is Nothing Then
					Me.buttonAppearanceHolder = New AppearanceHolder
					AddHandler Me.buttonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Return Me.buttonAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				' Assigning the appearance already held is a no-op, so it is not re-attached.
				If Me.buttonAppearanceHolder IsNot Nothing AndAlso _
					Me.buttonAppearanceHolder.HasAppearance AndAlso _
					value Is Me.buttonAppearanceHolder.Appearance Then
					Return
				End If

				If Me.buttonAppearanceHolder Is Nothing Then
					Me.buttonAppearanceHolder = New AppearanceHolder
					AddHandler Me.buttonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Me.buttonAppearanceHolder.Appearance = value
				' Only a repaint is needed here, because an appearance change does not alter the
				' child layout.
				Me.ControlUIElement.Invalidate()
			End Set
		End Property

		''' <summary>
		''' True as soon as the holder exists, even if no appearance properties were ever set;
		''' ShouldSerializeButtonAppearance also asks the holder itself.
		''' </summary>
		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasButtonAppearance() As Boolean
			Get
				Return Me.buttonAppearanceHolder IsNot Nothing
			End Get
		End Property

		Protected Function ShouldSerializeButtonAppearance() As Boolean
			Return Me.HasButtonAppearance AndAlso Me.buttonAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetButtonAppearance()
			' Does nothing when no holder was ever created, so resetting never creates one.
			If Me.HasButtonAppearance Then
				Me.buttonAppearanceHolder.Reset()
				Me.ControlUIElement.DirtyChildElements()
			End If
		End Sub

#End Region  ' ButtonAppearance

#Region "Default set/reset methods"

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetDropDownButtonAlignment()
			' Goes through the property so both editors are updated and a change notification is
			' raised.
			Me.DropDownButtonAlignment = defaultDropDownButtonAlignment
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetDropDownButtonDisplayStyle()
			' Writes the field directly, so unlike the property setter it raises no change
			' notification and does not set the editors' IncludeDropDownButton. The relayout then
			' applies ShouldDisplayDropdown to the control editor.
			Me.dropDownButtonDisplayStyleValue = defaultDropDownButtonDisplayStyle
			Me.ControlUIElement.DirtyChildElements(True)
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetDropDownStyle()
			' Goes through the property, which already relayouts when the value changes; the extra
			' dirty call on mainElement relayouts even when it does not.
			Me.DropDownStyle = defaultDropDownStyle
			Me.mainElement.DirtyChildElements(True)
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetButtonStyle()
			Me.buttonStyleValue = defaultButtonStyle
			Me.ControlUIElement.DirtyChildElements(True)
		End Sub

#End Region ' Default set/reset methods

#Region "Should serialize methods"

		''' <summary>
		''' Each property is serialized only when its field differs from the matching default
		''' constant, which keeps designer code free of default values.
		''' </summary>
		Protected Function ShouldSerializeDropDownButtonAlignment() As Boolean
			Return Me.dropDownButtonAlignmentValue <> defaultDropDownButtonAlignment
		End Function

		Protected Function ShouldSerializeDropDownButtonDisplayStyle() As Boolean
			Return Me.dropDownButtonDisplayStyleValue <> defaultDropDownButtonDisplayStyle
		End Function

		Protected Function ShouldSerializeButtonStyle() As Boolean
			Return Me.buttonStyleValue <> defaultButtonStyle
		End Function

		Protected Function ShouldSerializeDropDownStyle() As Boolean
			Return Me.dropDownStyleValue <> defaultDropDownStyle
		End Function

#End Region ' Should serialize methods

#End Region ' Public Properties

#Region "Internal Properties and Methods"

		''' <summary>
		''' Maps Default to Button3D, so callers drawing the button always get a concrete style.
		''' </summary>
		Friend ReadOnly Property ButtonStyleResolved() As UIElementButtonStyle
			Get
				If Me.buttonStyleValue = UIElementButtonStyle.Default Then
					Return UIElementButtonStyle.Button3D
				End If

				Return Me.buttonStyleValue
			End Get
		End Property

		''' <summary>
		''' Gives friend code a way to run the same leave handling, including leaving edit mode,
		''' without a real focus change.
		''' </summary>
		Friend Sub InternalOnLeave()
			Me.OnLeave(New EventArgs)
		End Sub

#Region "Internal Methods"

		''' <summary>
		''' Values set on ButtonAppearance are merged in first. Each requested property still unset
		''' then gets a system default and has its flag cleared, so later resolution cannot
		''' overwrite it. Example: with BackColor and ForeColor requested and ButtonAppearance
		''' setting only ForeColor, BackColor becomes SystemColors.Control. Any flags still left are
		''' passed on to ResolveRemainingFontSettings.
		''' </summary>
		Public Sub ResolveButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			If Me.HasButtonAppearance Then
				Me.ButtonAppearance.MergeData(appearance, requestedProps)
			End If

			If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.BackColor) Then
				appearance.BackColor = SystemColors.Control
				requestedProps = requestedProps And Not Infragistics.Win.AppearancePropFlags.BackColor
			End If

			If (requestedProps And AppearancePropFlags.BackColorDisabled) <> 0 AndAlso Not appearance.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.BackColorDisabled) Then
				appearance.BackColorDisabled = SystemColors.Control
				requestedProps = requestedProps And Not Infragistics.Win.AppearancePropFlags.BackColorDisabled
			End If

			If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.ForeColor) Then
				appearance.ForeColor = SystemColors.ControlText
				requestedProps = requestedProps And Not Infragistics.Win.AppearancePropFlags.ForeColor
			End If

			If (requestedProps And AppearancePropFlags.ForeColorDisabled) <> 0 AndAlso Not appearance.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.ForeColorDisabled) Then
				appearance.ForeColorDisabled = SystemColors.ControlDark
				requestedProps = requestedProps And Not Infragistics.Win.AppearancePropFlags.ForeColorDisabled
			End If

			If (requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.BorderColor) Then
				appearance.BorderColor = SystemColors.ControlDark
				requestedProps = requestedProps And Not Infragistics.Win.AppearancePropFlags.BorderColor
			End If

			If (requestedProps And AppearancePropFlags.BorderColor3DBase) <> 0 AndAlso Not appearance.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.BorderColor3DBase) Then
				appearance.BorderColor3DBase = SystemColors.Control
				requestedProps = requestedProps And Not Infragistics.Win.AppearancePropFlags.BorderColor3DBase
			End If

			If (requestedProps And AppearancePropFlags.TextHAlign) <> 0 AndAlso Not appearance.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.TextHAlign) Then
				' Button text and images default to centered both horizontally and vertically.
				appearance.TextHAlign = HAlign.Center
				requestedProps = requestedProps And Not Infragistics.Win.AppearancePropFlags.TextHAlign
			End If

			If (requestedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso Not appearance.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.TextVAlign) Then
				appearance.TextVAlign = VAlign.Middle
				requestedProps = requestedProps And Not Infragistics.Win.AppearancePropFlags.TextVAlign
			End If

			If (requestedProps And AppearancePropFlags.ImageHAlign) <> 0 AndAlso Not appearance.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.ImageHAlign) Then
				appearance.ImageHAlign = HAlign.Center
				requestedProps = requestedProps And Not Infragistics.Win.AppearancePropFlags.ImageHAlign
			End If

			If (requestedProps And AppearancePropFlags.ImageVAlign) <> 0 AndAlso Not appearance.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.ImageVAlign) Then
				appearance.ImageVAlign = VAlign.Middle
				requestedProps = requestedProps And Not Infragistics.Win.AppearancePropFlags.ImageVAlign
			End If

			Me.ResolveRemainingFontSettings(appearance, requestedProps)
		End Sub

#End Region ' Internal Methods

#End Region ' Internal Properties and Methods

#Region "Private Properties and Methods"

#Region "Private Methods"

#Region "Editor Event Handlers/Fires"

		''' <summary>
		''' Created on first read and cached, so each read returns the same delegate instance.
		''' </summary>
		Protected ReadOnly Property SelectionChangeCommittedEventHandler() As EventHandler
			Get
				If (selectionChangeCommittedHandler Is Nothing) Then
					selectionChangeCommittedHandler = AddressOf Me.OnSelectionChangeCommitted
				End If
				Return selectionChangeCommittedHandler
			End Get
		End Property
		Private selectionChangeCommittedHandler As EventHandler = Nothing

		Protected ReadOnly Property SelectionChangedEventHandler() As EventHandler
			Get
				If (selectionChangedHandler Is Nothing) Then
					selectionChangedHandler = AddressOf Me.OnSelectionChanged
				End If
				Return selectionChangedHandler
			End Get
		End Property
		Private selectionChangedHandler As EventHandler = Nothing

		''' <summary>
		''' Overridable step between the editor's event and the public one. An override that does
		''' not call FireSelectionChangeCommitted suppresses the public event.
		''' </summary>
		Protected Overridable Sub OnSelectionChangeCommitted(ByVal sender As Object, ByVal args As EventArgs)
			Me.FireSelectionChangeCommitted(args)
		End Sub

		''' <summary>
		''' Protected Friend so friend code can raise the public event directly without an editor
		''' event.
		''' </summary>
		Protected Friend Overridable Sub FireSelectionChangeCommitted(ByVal e As EventArgs)
			RaiseEvent SelectionChangeCommitted(Me, e)
		End Sub

		Protected Overridable Sub OnSelectionChanged(ByVal sender As Object, ByVal args As EventArgs)
			Me.FireSelectionChanged(args)
		End Sub

		Protected Friend Overridable Sub FireSelectionChanged(ByVal e As EventArgs)
			RaiseEvent SelectionChanged(Me, e)
		End Sub


		''' <summary>
		''' When the editor holds a valid non-null value, Text is rebuilt from DataValueToText; an
		''' empty edit text on a Nullable control sets Text to Nothing instead. Otherwise Text is
		''' cleared.
		''' </summary>
		Protected Overrides Sub OnValueChanged(ByVal sender As Object, ByVal args As EventArgs)
			If Me.ControlEditor.IsValid AndAlso Me.ControlEditor.Value IsNot Nothing Then
				Me.SetText(Me.ControlEditor.DataValueToText(Me.ControlEditor.Value, Me.Owner, Nothing))

				If Me.ControlEditor.CurrentEditText = String.Empty AndAlso _
				   Me.Nullable Then

					Me.SetText(Nothing)
				End If

				' TextChanged is raised on the base explicitly, because SetText is used here
				' instead of the Text property.
				MyBase.OnTextChanged(New EventArgs)
			Else

				' Without a DataFilter, or when the editor cannot convert from editor to owner,
				' Text is cleared through the property. Otherwise only the textValue backing field
				' is cleared.
				If Me.DataFilter Is Nothing OrElse _
				   Me.ControlEditor.CanHandleConversionInternal(ConversionDirection.EditorToOwner) <> DefaultableBoolean.True Then

					Me.Text = String.Empty
				Else
					Me.textValue = String.Empty
				End If
			End If

			' Every editor value change marks the control as modified and raises ValueChanged,
			' whichever branch ran.
			Me.Modified = True
			Me.FireValueChanged(args)
		End Sub

		''' <summary>
		''' These three pass the editor's args object straight to the matching Fire method, which
		''' raises the public event with this control as sender.
		''' </summary>
		Protected Overridable Sub OnBeforeDropDown(ByVal sender As Object, ByVal args As CancelEventArgs)
			Me.FireBeforeDropDown(args)
		End Sub

		Protected Overridable Sub OnAfterDropDown(ByVal sender As Object, ByVal args As EventArgs)
			Me.FireAfterDropDown(args)
		End Sub

		Protected Overridable Sub OnAfterCloseUp(ByVal sender As Object, ByVal args As EventArgs)
			Me.FireAfterCloseUp(args)
		End Sub

		Protected Friend Overridable Sub FireBeforeDropDown(ByVal e As CancelEventArgs)
			RaiseEvent BeforeDropDown(Me, e)
		End Sub

		Protected Friend Overridable Sub FireAfterDropDown(ByVal e As System.EventArgs)
			RaiseEvent AfterDropDown(Me, e)
		End Sub

		Protected Friend Overridable Sub FireAfterCloseUp(ByVal e As EventArgs)
			RaiseEvent AfterCloseUp(Me, e)
		End Sub

		''' <summary>
		''' Cached the same way as the selection handlers, so the constructor subscribes one stable
		''' delegate per event.
		''' </summary>
		Protected ReadOnly Property BeforeDropDownEventHandler() As CancelEventHandler
			Get
				If (beforeDropDownHandler Is Nothing) Then
					beforeDropDownHandler = AddressOf Me.OnBeforeDropDown
				End If
				Return beforeDropDownHandler
			End Get
		End Property

		Protected ReadOnly Property AfterDropDownEventHandler() As EventHandler
			Get
				If (afterDropDownHandler Is Nothing) Then
					afterDropDownHandler = AddressOf Me.OnAfterDropDown
				End If
				Return afterDropDownHandler
			End Get
		End Property

		Protected ReadOnly Property AfterCloseUpEventHandler() As EventHandler
			Get
				If (afterCloseUpHandler Is Nothing) Then
					afterCloseUpHandler = AddressOf Me.OnAfterCloseUp
				End If
				Return afterCloseUpHandler
			End Get
		End Property

		Private beforeDropDownHandler As CancelEventHandler = Nothing
		Private afterDropDownHandler As EventHandler = Nothing
		Private afterCloseUpHandler As EventHandler = Nothing

#End Region ' Editor Event Handlers/Fires

#Region "Private/Default"

		''' <summary>
		''' Runs the control's own OnKeyDown first, so a KeyDown handler that sets Handled stops all
		''' further processing. After that, F4 toggles the list, Escape closes an open list but
		''' still reaches the editor, and Tab or Shift+Tab moves focus. All other keys are passed to
		''' the editor as an IEmbeddableTextBoxListener.
		''' </summary>
		Protected Overrides Sub OnEditorKeyDown(ByVal sender As System.Object, ByVal args As System.Windows.Forms.KeyEventArgs)
			Me.OnKeyDown(args)

			If args.Handled Then
				Return
			End If

			If args.KeyData = Keys.F4 Then
				If Me.ControlEditor.IsDroppedDown Then
					Me.ControlEditor.CloseUp()
				Else
					Me.ControlEditor.DropDown()
				End If
				' F4 is finished once it toggles the list and never reaches the editor.
				Return
			End If

			If args.KeyData = Keys.Escape Then
				If Me.ControlEditor.IsDroppedDown Then
					Me.ControlEditor.CloseUp()
				End If
			End If

			Dim eventHandled As Boolean = False

			' Tab keys are always marked handled by this method, so they never reach the editor
			' listener below.
			If args.KeyData = Keys.Tab OrElse args.KeyData = (Keys.Shift Or Keys.Tab) Then
				eventHandled = True
				' Exit Editmode if we are leaving the control
				If Me.ControlEditor.IsInEditMode AndAlso Not Me.AlwaysInEditMode Then
					Me.ControlEditor.ExitEditMode(True, True)
				End If

				Dim forward As Boolean = True
				' Direction comes from the live modifier state rather than from args.KeyData;
				' Shift+Tab gives a backward move.
				If (System.Windows.Forms.Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
					forward = False
				End If

				Try
					' On a user control the control focuses itself with edit mode entry
					' suppressed, then lets ProcessDialogKey move focus within the container. The
					' Finally clears the flag even on the early returns.
					If TextEditorControlBase.IsOnUserControl(Me) Then
						Me.dontEnterEditModeOnFocus = True
						If Not MyBase.Focus() Then
							' Do not set as handled when focus shift not successful
							Return
						End If

						args.Handled = Me.ProcessDialogKey(args.KeyData)
						Return
					End If
				Finally
					Me.dontEnterEditModeOnFocus = False
				End Try

				' Reached only when the control is not on a user control.
				Me.SetFocusToNextControl(forward)
			End If

			If eventHandled Then
				Return
			End If

			' ControlEditor is used through the listener interface so the editor's own text-box
			' key handling runs.
			Dim listener As IEmbeddableTextBoxListener = Me.ControlEditor
			listener.OnKeyDown(args)
		End Sub


		Private Sub OnEditorMouseDown(ByVal sender As Object, ByVal e As EmbeddableMouseDownEventArgs)
			Try
				bypassMouseHandlingValue = True
			Finally
				bypassMouseHandlingValue = False
			End Try
		End Sub

		Private Sub OnEditorMouseUp(ByVal sender As Object, ByVal e As EmbeddableMouseEventArgs)
			Try
				bypassMouseHandlingValue = True
			Finally
				bypassMouseHandlingValue = False
			End Try
		End Sub

#End Region ' Private/Default


		''' <summary>
		''' Supplies the owner that the editor queries for this control; the Value setter and
		''' OnValueChanged pass it to DataValueToText.
		''' </summary>
		Protected Overrides Function CreateOwner() As Infragistics.Win.EmbeddableEditorOwnerBase
			Return New EditorWithTextDropDownControlOwnerBase(Me)
		End Function 'CreateOwner


#End Region ' Private Methods

#End Region ' Private Properties and Methods

#Region " Value Related Methods "

		''' <summary>
		''' Attempts to set the value and returns true if value was set.
		''' </summary>
		''' <param name="newVal">The value to be set</param>
		''' <returns>False usually indicating that get/set should be handled in another manner by the derived class.</returns>
		''' <remarks>This is the base class implementation. Derived classes should override this method to provide a more strongly
		''' typed Value property. 
		'''  The base class implementation of this function always returns false. It is called by the access 
		''' property (get/set), and should set the TextValue property and can return True indicating that access to the value was
		''' handled in the other method or return False indicating that the access property should handle set/get for this value.
		''' </remarks>
		Friend Overridable Function InternalSetValue(ByVal newVal As Object) As Boolean
			Return False
        End Function

		''' <summary>
		''' Attempts to get the the value and returns true if value was retrieved.
		''' </summary>
		''' <param name="val">Returns the value to be set</param>
		''' <returns>False usually indicating that get/set should be handled in another manner by the derived class.</returns>
		''' <remarks>This is the base class implementation. Derived classes should override this method to provide a more strongly
		''' typed Value property. 
		''' The base class implementation of this function always returns false. It is called by the access 
		''' property (get/set), and should get the value from the TextValue property and can return True indicating that access to the value was
		''' handled in the other method or return False indicating that the access property should handle set/get for this value.
		''' </remarks>
		Friend Overridable Function InternalGetValue(ByRef val As Object) As Boolean
			' The ByRef argument is always assigned, so callers see Nothing when this base version
			' reports False.
			val = Nothing
            Return False
        End Function

#End Region ' Value Related Methods

#Region "Non-Browsalbe Properties hide/show from derived classes"

#Region "BackColor"
		''' <summary>
		''' These four overrides are hidden from the designer. Each writes the value both to the
		''' base control and to Appearance, so the appearance used for painting matches the standard
		''' property.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		<Browsable(False)> _
		Public Overrides Property BackColor() As Color
			Get
				Return MyBase.BackColor
			End Get
			Set(ByVal Value As Color)
				MyBase.BackColor = Value
				Me.Appearance.BackColor = Value
			End Set
		End Property
#End Region ' BackColor

#Region "BackgroundImage"
		<Browsable(False)> _
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Overrides Property BackgroundImage() As Image
			Get
				Return MyBase.BackgroundImage
			End Get
			Set(ByVal Value As Image)
				MyBase.BackgroundImage = Value
				Me.Appearance.ImageBackground = Value
			End Set
		End Property
#End Region ' BackgroundImage 

#Region "ForeColor"
		<Browsable(False)> _
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Overrides Property ForeColor() As Color
			Get
				Return MyBase.ForeColor
			End Get
			Set(ByVal Value As Color)
				MyBase.ForeColor = Value
				Me.Appearance.ForeColor = Value
			End Set
		End Property
#End Region ' ForeColor

#Region "Cursor"
		<Browsable(False)> _
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Overrides Property Cursor() As Cursor
			Get
				Return MyBase.Cursor
			End Get
			Set(ByVal Value As Cursor)
				MyBase.Cursor = Value
				Me.Appearance.Cursor = Value
			End Set
		End Property
#End Region ' Cursor 

#End Region ' No hide/show from derived classes

	End Class ' EditorWithTextDropDownControlBase


#End Region ' EditorWithTextDropDownControlBase

#Region "TextEditorControlBaseDesigner"

	''' <summary>
	''' Adds nothing to UltraControlDesigner.
	''' </summary>
	Public Class TextEditorControlBaseDesigner
		Inherits UltraControlDesigner

		Public Sub New()
		End Sub

	End Class 'TextEditorControlBaseDesigner

#End Region ' TextEditorControlBaseDesigner

#Region "EditorWithTextDropDownControlUIElementBase"

	''' <summary>
	''' Main element of the control. It holds the editor's embeddable element as its one child and
	''' decides on each layout whether the drop-down button is shown.
	''' </summary>
	Public Class EditorWithTextDropDownControlUIElementBase
		Inherits ControlUIElementBase

#Region "Constructor"

		Public Sub New(ByVal editor As EditorWithTextDropDownControlBase)
			' The control is passed for both base constructor arguments.
			MyBase.New(editor, editor)
		End Sub

#End Region ' Constructor

#Region "Overrides"

		Protected Overrides Sub PositionChildElements()
			' Retrieve a reference to the editor control
			Dim textDropDownControl As EditorWithTextDropDownControlBase = TryCast(Me.Control, EditorWithTextDropDownControlBase)

			' save reference to old collection, so we can toss it
			Dim oldElements As UIElementsCollection = Me.childElementsCollection

			If Me.childElementsCollection IsNot Nothing Then
				' Clear the child elements collection (so a new one will
				' be created, otherwise ExtractExistingElement() just re-uses
				' the existing collection...)
				Me.childElementsCollection = Nothing
			End If

			' Pulls an element of the editor's embeddable type out of the old collection so it can
			' be reused. createdElement records whether none was found and a new one is needed.
			Dim textElement As EditorWithTextAndDropDownUIElementBase = CType(UIElement.ExtractExistingElement(oldElements, textDropDownControl.ControlEditor.GetEmbeddableElementType(), True), EditorWithTextAndDropDownUIElementBase)
			Dim createdElement As Boolean = (textElement Is Nothing)

			' The extracted element, or Nothing, is handed to GetEmbeddableElement, which returns
			' the element to use.
			textElement = TryCast(textDropDownControl.ControlEditor.GetEmbeddableElement(Me, textDropDownControl.Owner, textDropDownControl, True, False, True, textElement), EditorWithTextAndDropDownUIElementBase)

			Dim etextDropDownEditor As EditorWithTextAndDropDownBase = TryCast(textDropDownControl.ControlEditor, EditorWithTextAndDropDownBase)

			If etextDropDownEditor IsNot Nothing Then
				' Button visibility is applied to the control editor on every layout, so
				' mouse-enter and focus changes take effect whenever the children are dirtied.
				etextDropDownEditor.IncludeDropDownButton = Me.ShouldDisplayDropdown
			End If
			' The embeddable element fills the whole area inside the borders.
			textElement.Rect = Me.RectInsideBorders
			Me.ChildElements.Add(textElement)

			' Mouse events are hooked only for a newly created element, so a reused element is not
			' hooked a second time.
			If createdElement Then
				textDropDownControl.HookIntoEditorMouseEvents(textElement)
			End If


		End Sub 'PositionChildElements


		''' <summary>
		''' Appearance resolution is delegated to the control, so control-level settings drive this
		''' element's look.
		''' </summary>
		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Dim control As EditorWithTextDropDownControlBase = CType(Me.Control, EditorWithTextDropDownControlBase)

			control.ResolveAppearance(appearance, requestedProps)
		End Sub

		''' <summary>
		''' When the control reports BypassMouseHandling, the press is reported as handled without
		''' base processing; OnMouseUp below does the same for the release.
		''' </summary>
		Protected Overrides Function OnPreMouseDown(ByRef msgInfo As MouseMessageInfo) As Boolean
			Dim controlAsTxtMaskComboBase As EditorWithTextDropDownControlBase = CType(Me.Control, EditorWithTextDropDownControlBase)

			If controlAsTxtMaskComboBase IsNot Nothing AndAlso controlAsTxtMaskComboBase.BypassMouseHandling Then

				Return True
			End If

			Return MyBase.OnPreMouseDown(msgInfo)
		End Function

		Protected Overrides Function OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
			Dim controlAsTxtMaskComboBase As EditorWithTextDropDownControlBase = CType(Me.Control, EditorWithTextDropDownControlBase)

			If controlAsTxtMaskComboBase IsNot Nothing AndAlso controlAsTxtMaskComboBase.BypassMouseHandling Then

				Return True
			End If

			Return MyBase.OnMouseUp(e)
		End Function

		''' <summary>
		''' Tracks whether the pointer is inside this element; read by ShouldDisplayDropdown and
		''' IsMouseOverElement.
		''' </summary>
		Private mouseOver As Boolean = False
		Protected Overrides Sub OnMouseEnter()
			mouseOver = True
			'special case on mouseEnter evaluation
			Dim textDropDownControl As EditorWithTextDropDownControlBase = TryCast(Me.Control, EditorWithTextDropDownControlBase)
			' Only the OnMouseEnter style depends on the pointer, so only that style needs a
			' relayout to show the button.
			If textDropDownControl.DropDownButtonDisplayStyle = ButtonDisplayStyle.OnMouseEnter Then
				Me.DirtyChildElements(True)
			End If

			MyBase.OnMouseEnter()
		End Sub

		Protected Overrides Sub OnMouseLeave()
			mouseOver = False

			Dim textDropDownControl As EditorWithTextDropDownControlBase = TryCast(Me.Control, EditorWithTextDropDownControlBase)
			' Leaving also relayouts when AlwaysInEditMode is set, and with OnMouseEnter this lets
			' the button hide again.
			If (textDropDownControl.DropDownButtonDisplayStyle = ButtonDisplayStyle.OnMouseEnter OrElse textDropDownControl.AlwaysInEditMode) Then
				Me.DirtyChildElements(True)
			End If

			MyBase.OnMouseLeave()
		End Sub

		Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
			Get
				Return System.Windows.Forms.Border3DSide.All
			End Get
		End Property

#End Region ' Overrides

#Region "Internal Properties"

		''' <summary>
		''' Design mode shows the button for every style but Never. Otherwise Always shows it, Never
		''' hides it, and OnMouseEnter shows it while the pointer is over the element or the editor
		''' is editing; any other style shows it. Example: with OnMouseEnter, the pointer outside
		''' and the editor not editing, the result is False.
		''' </summary>
		Friend ReadOnly Property ShouldDisplayDropdown() As Boolean
			Get
				Dim dropDownEditor As EditorWithTextDropDownControlBase = TryCast(Me.Control, EditorWithTextDropDownControlBase)

				If dropDownEditor.IsDesignMode AndAlso dropDownEditor.DropDownButtonDisplayStyle <> ButtonDisplayStyle.Never Then
					Return True
				End If

				If dropDownEditor.DropDownButtonDisplayStyle = ButtonDisplayStyle.Always Then
					Return True
				ElseIf dropDownEditor.DropDownButtonDisplayStyle = ButtonDisplayStyle.Never Then
					Return False
				Else

					If dropDownEditor.DropDownButtonDisplayStyle = ButtonDisplayStyle.OnMouseEnter Then
						Dim embeddableUIElement As EditorWithTextAndDropDownUIElementBase = TryCast(GetDescendant(GetType(EditorWithTextAndDropDownUIElementBase)), EditorWithTextAndDropDownUIElementBase)
						If embeddableUIElement IsNot Nothing Then
							Return mouseOver OrElse embeddableUIElement.Editor.IsInEditMode
						Else
							' With no embeddable element found, focus within the control stands in
							' for edit mode.
							Return mouseOver OrElse Me.Control.ContainsFocus
						End If
					Else
						Return True
					End If
				End If
			End Get
		End Property

		Friend ReadOnly Property IsMouseOverElement() As Boolean
			Get
				' The embeddable element's hot-tracking state is used when it exists; otherwise
				' the element's own mouseOver flag is used.
				If Me.EmbeddableElement IsNot Nothing Then
					Return Me.EmbeddableElement.IsHotTracking
				End If

				Return mouseOver
			End Get
		End Property

		Friend ReadOnly Property EmbeddableElement() As EmbeddableUIElementBase
			Get
				' Returns the first descendant of that type, or Nothing before the children are
				' built.
				Return TryCast(Me.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
			End Get
		End Property

#End Region ' Internal Properties

	End Class 'EditorWithTextDropDownControlUIElementBase

#End Region ' EditorWithTextDropDownControlUIElementBase

End Namespace 
