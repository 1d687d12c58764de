#Region "Imports"

Imports Infragistics.Win.Utilities
Imports System.Runtime.Serialization
Imports Infragistics.Shared


Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Reflection
Imports System.Globalization
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win.UltraWinToolbars

Imports Infragistics.Win
Imports System.Drawing.Imaging
#End Region


Namespace Infragistics.Win.UltraWinToolbars
	''' <summary>
	''' <see cref="Infragistics.Win.UltraWinToolbars.TextBoxTool"/> class.
	''' </summary>
	<Serializable()> _
	<TypeConverter(GetType(TextBoxTool.TextBoxToolConverter))> _
	Partial Public Class TextBoxTool
		Inherits ToolBase
		Implements ISerializable


		' Cache AccessibleObject. IOIP registers and unregisters the accessibility object between activations
		' and deactivations. Need to cache it so that the internal state is maintained.
		'
		Private editorAccessibleObject As System.Windows.Forms.AccessibleObject

#Region "Constructors"
		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="key">Unique key that identifies the tool.</param>
		Public Sub New(ByVal key As String)
			MyBase.New(key)
		End Sub


		' We have to implement deserialization constructors on all non-sealed
		' classes on up the chain.
		''' <summary>
		''' Serialization constructor
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)

			' when deserializing, do not create an instance of the extra props
			' since this will be done by the top level object. we will automatically
			' get the extra props for this instance in the constructor
			Me.m_serializedProps = Nothing

			' if we're deserializing we need to allow our props to be set so deserialization 
			' serializes the private members and does not call the ShouldSerialize* or 
			' Reset* methods for the properties
			'
			For Each entry As SerializationEntry In info

				' Values are parked in the SerializedProps buffer and moved into the shared block
				' by Initialize. Each entry passes the buffer's current value, the field default,
				' as its fallback. Names must match those written by GetObjectData. Unknown names
				' are ignored, and a property absent from the stream keeps its default.
				Select Case entry.Name
					Case "CharacterCasing" : SerializedProps.m_characterCasing = CType(Utils.DeserializeProperty(entry, GetType(System.Windows.Forms.CharacterCasing), Me.SerializedProps.m_characterCasing), System.Windows.Forms.CharacterCasing)
					' The appearance has no buffered default, so Nothing is passed as the
					' fallback.
					Case "EditAppearance" : SerializedProps.editAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
					Case "Locked" : SerializedProps.m_locked = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me.SerializedProps.m_locked), Boolean)
					Case "MaxLength" : SerializedProps.m_maxLength = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me.SerializedProps.m_maxLength), Integer)
					Case "PasswordChar" : SerializedProps.m_passwordChar = CType(Utils.DeserializeProperty(entry, GetType(String), Me.SerializedProps.m_passwordChar), String)
					Case "Text" : SerializedProps.m_text = CType(Utils.DeserializeProperty(entry, GetType(String), Me.SerializedProps.m_text), String)
					Case "VerticalDisplayStyle" : SerializedProps.m_verticalDisplayStyle = CType(Utils.DeserializeProperty(entry, GetType(VerticalDisplayStyle), Me.SerializedProps.m_verticalDisplayStyle), VerticalDisplayStyle)
				End Select
			Next entry
		End Sub


		' Need to call the base members with the same prototype. This will
		' indirectly be called by deserialization and serialization code
		' that takes an ISerializable.
		''' <summary>
		''' ISerializable.GetObjectData implementation
		''' </summary>
		Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
			' Routes the interface call to the overridable GetObjectData, so the most derived
			' override writes the data.
			Me.GetObjectData(info, context)
		End Sub
#End Region 'Constructors

#Region "CharacterCasing"

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Returns or sets a value controlling the case of text entered in the TextBoxPart.
		''' </summary>
		''' <remarks>
		''' <p class="body">Returns or sets a value controlling the case of text entered in the TextBoxPart.</p>
		''' </remarks>
		''' -----------------------------------------------------------------------------
		<LocalizedDescription("LD_TextBoxTool_P_CharacterCasing"), LocalizedCategory("LC_Appearance")> _
		Public Property CharacterCasing() As System.Windows.Forms.CharacterCasing
			Get
				Return Me.ExtraSharedProps.CharacterCasing
			End Get
			Set(ByVal Value As System.Windows.Forms.CharacterCasing)
				Me.ExtraSharedProps.CharacterCasing = Value
			End Set
		End Property

		''' <summary>
		''' Returns true if the CharacterCasing property should be serialized.
		''' </summary>
		Protected Friend Function ShouldSerializeCharacterCasing() As Boolean
			' Only the root tool writes shared values. Normal is the default.
			Return Me.IsRootTool AndAlso Me.ExtraSharedProps.CharacterCasing <> System.Windows.Forms.CharacterCasing.Normal
		End Function

		''' <summary>
		''' Resets the CharacterCasing back to its default value (Normal)
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetCharacterCasing()
			Me.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
		End Sub

#End Region

		''' <summary>
		''' Returns the default size for a tool in logical units.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		  Public Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
			Get
				' Vertically the tool is a button with the base size. Horizontally it is 90 wide
				' and a standard tool high.
				If Me.IsVertical Then
					Return MyBase.DefaultSize
				Else
					Return New Size(TextBoxTool.DEFAULT_TEXTBOX_WIDTH, ToolBase.DEFAULT_TOOL_HEIGHT)
				End If
			End Get
		End Property

		''' <summary>
		''' Helper property used to determine the default horizontal alignment of the caption.
		''' </summary>
		Protected Friend Overrides ReadOnly Property DefaultTextHAlign() As HAlign
			Get
				Return HAlign.Left
			End Get
		End Property

#Region "EditAppearance"

		''' <summary>
		''' Returns or sets the appearance for the embeddable EditAreaPart of the TextBoxPart.
		''' </summary>
		<LocalizedDescription("LD_TextBoxTool_P_EditAppearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		LocalizedCategory("LC_Appearance")> _
		Public Property EditAppearance() As AppearanceBase
			Get
				Return Me.ExtraSharedProps.EditAppearance
			End Get
			Set(ByVal Value As AppearanceBase)
				Me.ExtraSharedProps.EditAppearance = Value
			End Set
		End Property

		''' <summary>
		''' Returns a boolean value indicating whether an appearance has been allocated by this instance.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasEditAppearance() As Boolean
			Get
				Return Me.ExtraSharedProps.HasEditAppearance
			End Get
		End Property


		''' <summary>
		''' Indicates whether the EditAppearance property should be serialized.
		''' </summary>
		Protected Function ShouldSerializeEditAppearance() As Boolean
			Return Me.IsRootTool AndAlso Me.ExtraSharedProps.ShouldSerializeEditAppearance()
		End Function

		''' <summary>
		''' Resets the EditAppearance to default.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetEditAppearance()
			Me.ExtraSharedProps.ResetEditAppearance()
		End Sub

#End Region 'EditAppearance

#Region "IsInEditMode"

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Determines if the Text of the Editor within the Tool is being edited by the user.
		''' </summary>
		''' <remarks>
		''' <p class="body">Setting this property to true to enter edit mode, provided that the editor within the tool can be edited. To check if a tool is contained on an activated toolbar and is active, check the <see cref="ToolBase.IsActiveTool"/> property.</p>
		''' </remarks>
		''' <seealso cref="ToolInstanceProps.DisplayStyle"/>
		''' <seealso cref="ToolBase.IsActiveTool"/>
		''' -----------------------------------------------------------------------------
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Shadows Property IsInEditMode() As Boolean
			Get
				' With no manager there is no editor to ask.
				If Nothing Is Me.ToolbarsManager Then
					Return False
				End If

				' All text tools of one manager share this editor, so edit mode on the editor
				' alone is not enough.
				If (Not Me.Editor.IsInEditMode) Then
					Return False
				End If

				' if the object that owns the element being edited is this tool
				' then we are in edit mode.
				Dim owningTool As ToolBase = TryCast(Me.Editor.ElementBeingEdited.OwnerContext, ToolBase)

				' Comparing SharedProps rather than the tool makes every instance of the same tool
				' report true while any one of them is edited.
				Return Not (owningTool Is Nothing) AndAlso owningTool.SharedProps Is Me.SharedProps
			End Get
			Set(ByVal Value As Boolean)
				' determine if we are entering or leaving
				If Me.IsInEditMode <> Value Then
					' cause the editor to enter edit mode
					If Value Then
						' Make the tool active.
						Me.IsActiveTool = True

						' only enter edit mode on the editor if the owner is active
						If Not Me.IsActiveTool Then
							' Setting IsActiveTool can leave the tool inactive. Edit mode is then
							' refused with an exception.
							Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_49"))
						End If


						' The editor works on the embeddable element inside the tool's element. No
						' UI element throws. If no embeddable descendant exists, the request
						' returns without entering edit mode.
						Dim element As UIElement = Me.UIElement
						Debug.Assert(element IsNot Nothing, "No ui element for tool !")
						If element Is Nothing Then
							' We should really notify the developer that the operation is invalid.
							Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_50"))
						End If

						Debug.Assert(element IsNot Nothing)
						If element IsNot Nothing Then
							element = element.GetDescendant(GetType(EmbeddableUIElementBase))
						End If

						Debug.Assert(element IsNot Nothing)
						If Not (element Is Nothing) Then
							Me.Editor.EnterEditMode(TryCast(element, EmbeddableUIElementBase))

						End If
					Else
						' otherwise cause the editor to exit edit mode (possibly restoring
						' the edits to what they were)
						' 
						Me.Editor.ExitEditMode(False, True)
					End If
				End If
			End Set
		End Property

#End Region ' IsInEditMode

#Region "Locked"

		''' <summary>
		''' Returns or sets a value indicating whether the part can be edited at run-time by users.
		''' </summary>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_TextBoxTool_P_Locked")> _
		Public Property Locked() As Boolean
			Get
				Return Me.ExtraSharedProps.Locked
			End Get
			Set(ByVal Value As Boolean)
				Me.ExtraSharedProps.Locked = Value
			End Set
		End Property

		''' <summary>
		''' Resets the Locked to default.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetLocked()
			Me.Locked = False
		End Sub

#End Region 'Locked

#Region "Comment MaxLength"

		''' <summary>
		''' Returns or sets the maximum number of characters that the user can enter into the part.
		''' </summary>
		<LocalizedDescription("LD_TextBoxTool_P_MaxLength"), LocalizedCategory("LC_Behavior")> _
		Public Property MaxLength() As Integer
			Get
				Return Me.ExtraSharedProps.MaxLength
			End Get
			Set(ByVal Value As Integer)
				Me.ExtraSharedProps.MaxLength = Value
			End Set
		End Property

		''' <summary>
		''' Returns true if the MaxLength property should be serialized.
		''' </summary>
		Protected Friend Function ShouldSerializeMaxLength() As Boolean
			' 0 is the default, and negative values are not written either.
			Return Me.IsRootTool AndAlso Me.ExtraSharedProps.MaxLength > 0
		End Function

		''' <summary>
		''' Resets the MaxLength back to its default value (0)
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetMaxLength()
			Me.ExtraSharedProps.MaxLength = 0
		End Sub

#End Region

#Region "Comment PasswordChar"

		''' <summary>
		''' Returns or sets the single character to display in place of characters entered by the user. 
		''' </summary>
		<Localizable(True), LocalizedCategory("LC_Data"), _
		LocalizedDescription("LD_TextBoxTool_P_PasswordChar")> _
		Public Property PasswordChar() As String
			Get
				Return Me.ExtraSharedProps.PasswordChar
			End Get
			Set(ByVal Value As String)
				Me.ExtraSharedProps.PasswordChar = Value
			End Set
		End Property

		''' <summary>
		''' Returns true if the PasswordChar property should be serialized.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializePasswordChar() As Boolean
			Return Me.IsRootTool AndAlso Not String.Equals(Me.ExtraSharedProps.PasswordChar, String.Empty)
		End Function

		''' <summary>
		''' Resets the PasswordChar back to its default value (string.Empty)
		''' </summary>

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetPasswordChar()
			Me.PasswordChar = String.Empty
		End Sub

#End Region

#Region "SelectionLength"

		''' <summary>
		''' Gets/ sets the number of characters to be selected in the editable portion of the text box.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property SelectionLength() As Integer
			Get
				Return DirectCast(Me.Editor, EditorWithText).SelectionLength
			End Get
			Set(ByVal Value As Integer)
				' Check to see if the value is indeed different than the current value.
				'
				If Value <> DirectCast(Me.Editor, EditorWithText).SelectionLength Then
					' Notifies only on a real change. The value lives in the editor, not in this
					' tool.
					DirectCast(Me.Editor, EditorWithText).SelectionLength = Value
					Me.NotifyPropChange(PropertyIds.SelectionLength)
				End If
			End Set
		End Property

#End Region

#Region "SelectionStart"

		''' <summary>
		''' Gets/ sets the starting point of text selected in the editable portion of the text box.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property SelectionStart() As Integer
			Get
				Return DirectCast(Me.Editor, EditorWithText).SelectionStart
			End Get
			Set(ByVal Value As Integer)
				' Check to see if the value is indeed different than the current value.
				'
				If Value <> DirectCast(Me.Editor, EditorWithText).SelectionStart Then
					' Notifies only on a real change. The value lives in the editor, not in this
					' tool.
					DirectCast(Me.Editor, EditorWithText).SelectionStart = Value
					Me.NotifyPropChange(PropertyIds.SelectionStart)
				End If
			End Set
		End Property

#End Region

#Region "SelectedText"

		''' <summary>
		''' Gets/ sets the currently selected text in the editable portion of the text box.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property SelectedText() As String
			Get
				Return DirectCast(Me.Editor, EditorWithText).SelectedText
			End Get
			Set(ByVal Value As String)
				' Only set SelectedText if it's different than current value. Otherwise it
				' causes an extra value changed event to be fired when control exits edit mode.
				'
				If Not String.Equals(DirectCast(Me.Editor, EditorWithText).SelectedText, Value) Then
					DirectCast(Me.Editor, EditorWithText).SelectedText = Value
					Me.NotifyPropChange(PropertyIds.SelectedText)
				End If
			End Set
		End Property

#End Region


#Region "Comment Text"

		''' <summary>
		''' Returns or sets the text of the part.
		''' </summary>
		<LocalizedDescription("LD_TextBoxTool_P_Text"), LocalizedCategory("LC_Data"), _
		Localizable(True)> _
		Public Property Text() As String
			Get
				' While this tool is in edit mode, the live editor text wins over the stored text.
				' The exception is entry into edit mode, when the stored text is returned. Nothing
				' from the editor reads as empty.
				If Me.IsInEditMode AndAlso Not Me.Editor.IsEnteringEditMode Then
					Dim newVal As String = Me.Editor.CurrentEditText

					If newVal Is Nothing Then
						Return String.Empty
					Else
						Return newVal
					End If
				Else
					Return Me.ExtraSharedProps.Text
				End If
			End Get
			Set(ByVal Value As String)
				' Check to make sure that we are being edited...
				'
				If Me.IsInEditMode Then
					If Not String.Equals(Me.Editor.CurrentEditText, Value) Then

						' A ComboBoxTool in DropDownList style accepts only entries found in its
						' value list. A found entry sets the editor to the list item. Text not in
						' the list leaves the editor untouched and stores empty text.
						Dim combo As ComboBoxTool = TryCast(Me, ComboBoxTool)

						If combo IsNot Nothing AndAlso combo.DropDownStyle = DropDownStyle.DropDownList Then
							Dim index As Integer = -1
							Dim vl As IValueList = combo.ValueList

							Dim item As Object = vl.GetValue(Value, index)

							If index <> -1 Then
								Me.Editor.Value = item
							Else
								Value = String.Empty
							End If
						Else
							Me.Editor.Value = Value
						End If

					End If
				End If

				' Runs in and out of edit mode alike. SetText ignores unchanged text, so assigning
				' the same string raises no notification and no ToolValueChanged.
				Me.ExtraSharedProps.SetText(Value, Me)
			End Set
		End Property

		''' <summary>
		''' Returns true if the Text property should be serialized.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Function ShouldSerializeText() As Boolean
			Return Me.IsRootTool AndAlso Not String.Equals(Me.ExtraSharedProps.Text, String.Empty)
		End Function

		''' <summary>
		''' Resets the Text back to its default value (string.Empty)
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetText()
			' Goes through Text. In edit mode the editor is cleared too, and ToolValueChanged
			' fires when the text was not already empty.
			Me.Text = String.Empty
		End Sub

#End Region

#Region "VerticalDisplayStyle"

		''' <summary>
		''' Returns or sets the display style of the tool when the toolbar is docked vertically. Valid values include Hide and ShowAsButton.
		''' </summary>
		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_TextBoxTool_P_VerticalDisplayStyle")> _
		Public Property VerticalDisplayStyle() As VerticalDisplayStyle
			Get
				Return Me.ExtraSharedProps.VerticalDisplayStyle
			End Get
			Set(ByVal Value As VerticalDisplayStyle)
				Me.ExtraSharedProps.VerticalDisplayStyle = Value
			End Set
		End Property

		''' <summary>
		''' Returns true if the VerticalDisplayStyle property should be serialized.
		''' </summary>
		Protected Friend Function ShouldSerializeVerticalDisplayStyle() As Boolean
			' ShowAsButton is the default, matching the field initializer and
			' ResetVerticalDisplayStyle.
			Return Me.IsRootTool AndAlso Me.ExtraSharedProps.VerticalDisplayStyle <> VerticalDisplayStyle.ShowAsButton
		End Function

		''' <summary>
		''' Resets the VerticalDisplayStyle back to its default value (ShowAsButton)
		''' </summary>

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetVerticalDisplayStyle()
			Me.VerticalDisplayStyle = VerticalDisplayStyle.ShowAsButton
		End Sub
#End Region 'VerticalDisplayStyle

#Region "Internal Properties"

#Region "Editor"

		''' <summary>
		''' Returns the embeddable editor.
		''' </summary>
		Protected Friend Overrides ReadOnly Property Editor() As EmbeddableEditorBase
			Get

				Dim manager As UltraToolbarsManager = Me.ToolbarsManager
				If Nothing Is manager Then
					' No manager means no editor, and this returns Nothing.
					Return Nothing
				End If

				' If we're an mdi merged child toolbar manager
				' we want to defer to the parents manager's editor.
				'
				If Not Nothing Is manager.MdiParentManager AndAlso manager.IsMdiMerged Then
					' Both conditions are needed: only an MDI-merged child defers to its parent's
					' editor. An unmerged child keeps its own editor.
					Return manager.MdiParentManager.TextEditor
				End If

				Return manager.TextEditor
			End Get
		End Property

#End Region 'Editor

#Region "EditValue"

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Gets or sets the value of the ToolBase instance.  
		''' </summary>
		''' -----------------------------------------------------------------------------
		Protected Friend Overrides Property EditValue() As Object
			Get
				Return Me.Text
			End Get
			Set(ByVal Value As Object)
				Dim textValue As String = TryCast(Value, String)

				' Nothing becomes empty text and strings pass through. Any other value is
				' converted by the editor's DataValueToText. Without an editor or a manager, such
				' a value becomes empty text.
				If Value Is Nothing Then
					Me.Text = String.Empty
				ElseIf textValue IsNot Nothing Then
					Me.Text = textValue


				Else
					' Try and convert it.
					Dim embEditor As EmbeddableEditorBase = Me.Editor
					If Nothing IsNot embEditor AndAlso Nothing IsNot Me.ToolbarsManager Then
						Me.Text = embEditor.DataValueToText(Value, ToolbarsManager.EmbeddableEditorOwner, Me)
					Else
						Me.Text = String.Empty
					End If
				End If

			End Set
		End Property

#End Region

#Region "IsVisibleOnVerticalToolbars"

		''' <summary>
		''' Returns false if the tool is hidden when the toolbar is docked vertically.
		''' </summary>
		Protected Friend Overrides ReadOnly Property IsVisibleOnVerticalToolbars() As Boolean
			Get
				' Only Hide hides the tool. Any other style leaves it visible.
				Return Not (Me.ExtraSharedProps.VerticalDisplayStyle = VerticalDisplayStyle.Hide)
			End Get
		End Property

#End Region 'IsVisibleOnVerticalToolbars

#Region "EditorContext"

		Friend Property EditorContext() As Object
			Get
				' Stored in the shared block, so all instances of the tool see the same context.
				Return Me.ExtraSharedProps.EditorContext
			End Get
			Set(ByVal Value As Object)
				Me.ExtraSharedProps.EditorContext = Value
			End Set
		End Property

#End Region 'EditorContext

#End Region 'Internal Properties

#Region "Methods"

		''' <summary>
		''' Part for resetting the properties on the part
		''' </summary>
		Public Overrides Sub Reset()
			' The extra values are shared, so only the root tool resets them. Any other instance
			' resets just its base properties.
			If Me.IsRootTool Then
				Me.ResetEditAppearance()
				Me.ResetText()
				Me.ResetCharacterCasing()
				Me.ResetLocked()
				Me.ResetMaxLength()
				Me.ResetPasswordChar()
				Me.ResetVerticalDisplayStyle()
			End If
			MyBase.Reset()
		End Sub

#End Region

#Region "Serialization"

		Private m_serializedProps As TextBoxToolExtraSharedProps = Nothing
		Private ReadOnly Property SerializedProps() As TextBoxToolExtraSharedProps
			Get
				' Buffer for deserialized values. It is created on first use by the serialization
				' constructor and released by Initialize.
				If Me.m_serializedProps Is Nothing Then
					Me.m_serializedProps = New TextBoxToolExtraSharedProps(Me)
				End If

				Return Me.m_serializedProps
			End Get
		End Property

#End Region 'Serialization

#Region "Methods"

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Internal method for changing the value of the Text property without raising a PropChange.
		''' </summary>
		''' -----------------------------------------------------------------------------
		Friend Sub InternalSetText(ByVal newVal As String)
			' Writes the field directly: no VerifyCanBeModified, no notification and no
			' ToolValueChanged.
			If Not Me.ExtraSharedProps Is Nothing Then
				Me.ExtraSharedProps.m_text = newVal
			End If
		End Sub

#End Region 'Methods

#Region "Overridden Methods"

#Region "AccessibleChildCount"

		Protected Overrides ReadOnly Property AccessibleChildCount() As Integer
			Get
				Return 1
			End Get
		End Property

#End Region 'AccessibleChildCount

#Region "AccessibleValue"

		Protected Friend Overrides Property AccessibleValue() As String
			Get
				' Accessibility goes through Text. Reads see the live editor text while editing,
				' and writes raise the same checks and events.
				Return Me.Text
			End Get
			Set(ByVal Value As String)
				Me.Text = Value
			End Set
		End Property

#End Region 'AccessibleValue

#Region "CalculateLogicalSizeOfToolInstance"

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Calculates the size of the tool instance.
		''' </summary>
		''' <returns>A logical size representing the size of the tool's instance actual dimensions</returns>
		''' <remarks>
		''' <p class="body">This function is called when trying to calculate the size of a tool instance.  If the tool overrides this funciton, then there's a good chance that the ToolBase.MinimumSize property needs to be adjusted to take into account the override.  Also, if the Tool supports changing the width based on the global console setting, then the CanSetToolWidth property should be overridden and, if necessary, the SetToolWidth property should be used to set the divisions for the tool.
		''' </p>
		''' </remarks>
		''' <seealso cref="ToolBase.MinimumSize"/>
		''' <seealso cref="ToolBase.SetDivisions"/>
		''' <seealso cref="ToolBase.CanSetToolWidth"/>
		''' <seealso cref="ToolBase.GetDivisions"/>
		''' <seealso cref="ToolsManagerCategories.GetToolWidthSetting"/>
		''' -----------------------------------------------------------------------------
		Protected Friend Overrides Function CalculateLogicalSizeOfToolInstance() As Size
			' On vertical toolbars the tool draws as a button, so it is sized as one.
			If (Me.IsVertical) Then
				Return CalculateLogicalSizeOfToolInstanceAsButton()
			End If

			Dim appearance As AppearanceData = New AppearanceData
			Dim requestedProperties As AppearancePropFlags = AppearancePropFlags.FontData

			Me.ResolveAppearance(True, appearance, requestedProperties, Me.DrawAsActive, False)

			Dim toolSize As Size = Me.DefaultSize

			Dim textSize As Size
			Dim buttonCaption As String = Me.CaptionResolved

			If ((buttonCaption IsNot Nothing AndAlso _
			   buttonCaption.Length > 0) AndAlso _
				Me.InstanceDisplaysText) Then
				textSize = (Me.ToolbarsManager.MeasureString(appearance, Nothing, buttonCaption))
			Else
				' With no caption shown, only the measured line height is used and the width is
				' dropped.
				textSize = (Me.ToolbarsManager.MeasureString(appearance, Nothing, "Wy"))
				textSize.Width = 0
			End If

			' In a menu the caption sits beside the edit area. The label padding is added even
			' with no caption. With a 40-wide caption and padding 4, the width is 90 + 40 + 4 =
			' 134. The height is the taller of the text and the default.
			If (Me.OwnerIsMenuInternal) Then
				toolSize.Width = toolSize.Width + textSize.Width + Me.ToolbarsManager.Metrics.EditorLabelPadding
				toolSize.Height = System.Math.Max(textSize.Height, toolSize.Height)
			Else

				' On toolbars the padding is added only when a caption is actually shown.
				If ((buttonCaption IsNot Nothing AndAlso _
					 buttonCaption.Length > 0) AndAlso _
					  Me.InstanceDisplaysText) Then
					toolSize.Width += textSize.Width + Me.ToolbarsManager.Metrics.EditorLabelPadding
				End If

				If Me.OwningToolbarInternal IsNot Nothing Then
				End If

				' Height is 4 plus the larger of the text and default heights, then 2 more in XP,
				' 2003 or VS2005 style and 3 more otherwise. Text 15 high and a default height of
				' 20 give 4 + 20 + 2 = 26.
				toolSize.Height = (4 + System.Convert.ToInt32(System.Math.Max(textSize.Height, toolSize.Height)))

				If Me.ToolbarsManager.IsXpOr2003OrVS2005Style Then
					toolSize.Height += 2
				Else
					toolSize.Height += 3
				End If

			End If

			Return toolSize
		End Function

#End Region 'CalculateLogicalSizeOfToolInstance

#Region "CanSetDisplayStyle"

		''' <summary>
		''' Returns "False."
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Protected Friend Overrides ReadOnly Property CanSetDisplayStyle() As Boolean
			Get
				Return False
			End Get
		End Property

#End Region 'CanSetDisplayStyle

#Region "CanSetToolWidth"

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Indicates if the tool will respond to global settings to set the width of the tool.
		''' </summary>
		''' <remarks>
		''' <p class="body">This function is called to determine if the tool will honor global settings for setting the tool's width.  Normally, tools that are able to change the width, such as a combo tool, would override this function to return true in order to distinguish the tool from the smaller push, state, popup menu tools.  If this function returns true, then during initialization, the ToolBase.SetDivisions will be called.  If the intial value of the SetDivisions function can be derived from an external source, such as the GroupByBox or ValueList, then the CanSetWidth function should be overridden since the ToolBase.SetDivisions will not be called if the tool can't set the width.</p>
		''' <p class="body"> When this function is overridden, typically the implementation of the GetDivisions will also need to change to reflect the updated value from the ToolBase.SetDivisions function.  If the GetDivisions function doesn't return the value as set by the SetDivisions function, then the tool won't respond correctly to changes in width settings through the ToolbarsManagerCategories.SetToolWidthSetting function.</p>
		''' </remarks>
		''' <seealso cref="ToolBase.MinimumSize"/>
		''' <seealso cref="ToolBase.SetDivisions"/>
		''' <seealso cref="ToolBase.CalculateLogicalSizeOfToolInstance"/>
		''' <seealso cref="ToolBase.GetDivisions"/>
		''' <seealso cref="ToolsManagerCategories.GetToolWidthSetting"/>
		''' -----------------------------------------------------------------------------
		Protected Friend Overrides ReadOnly Property CanSetToolWidth() As Boolean
			Get
				' A vertical tool is a button, so global width settings apply only in horizontal
				' layout.
				If Me.IsVertical Then
					Return False
				End If

				Return True

			End Get
		End Property

#End Region 'CanSetToolWidth

#Region "Clone"

		''' <summary>
		''' Creates a copy of the <b>TextBoxTool</b>.  
		''' </summary>
		''' <returns>A copy of the <b>TextBoxTool</b>.</returns>
		''' <seealso cref="InitializeFrom">InitializeFrom Method</seealso>
		''' 
		''' -----------------------------------------------------------------------------
		Protected Friend Overrides Function Clone(ByVal cloneNewInstance As Boolean) As ToolBase
			' The copy reuses this tool's Key. InitializeFrom, through cloneNewInstance, decides
			' whether the extra values are copied.
			Dim newTextBoxTool As TextBoxTool = New TextBoxTool(Key)

			Debug.Assert(Not Nothing Is newTextBoxTool)

			newTextBoxTool.InitializeFrom(Me, cloneNewInstance)
			Return newTextBoxTool
		End Function

#End Region 'Clone

#Region "DefaultAccessibleRole"

		''' <summary>
		''' Returns the default accessible role
		''' </summary>
		Protected Overrides ReadOnly Property DefaultAccessibleRole() As System.Windows.Forms.AccessibleRole
			Get
				Return System.Windows.Forms.AccessibleRole.Text
			End Get
		End Property

#End Region 'DefaultAccessibleRole

#Region "DefaultAction"

		''' <summary>
		''' Returns the string used to identify the tools default action for acc
		''' </summary>
		Protected Overrides ReadOnly Property DefaultAction() As String
			Get
				Return Nothing
			End Get
		End Property


#End Region 'DefaultAction

#Region "DefaultImage"

		Protected Friend Overrides ReadOnly Property DefaultImage() As System.Drawing.Image
			Get
				Dim manager As UltraToolbarsManager = Me.ToolbarsManager

				If Nothing Is manager Then
					Return Nothing
				End If

				Return manager.GetDefaultVerticalTextboxToolBitmap()
			End Get
		End Property

#End Region 'DefaultImage

#Region "DefaultInstanceDisplaysTextOnToolbars"

		''' <summary>
		''' Determines if a tools instance should display its text
		''' </summary>
		Protected Friend Overrides ReadOnly Property DefaultInstanceDisplaysTextOnToolbars() As Boolean
			Get
				Return False
			End Get
		End Property

#End Region 'DefaultInstanceDisplaysTextOnToolbars

#Region "DefaultInstanceDisplaysImageOnToolbars"

		''' <summary>
		''' Determines if a tools instance should display an Image.
		''' </summary>
		Protected Friend Overrides ReadOnly Property DefaultInstanceDisplaysImageOnToolbars() As Boolean
			Get
				Return False
			End Get
		End Property

#End Region 'DefaultInstanceDisplaysImageOnToolbars

#Region "GetAccessibleChild"

		Protected Overrides Function GetAccessibleChild(ByVal index As Integer) As System.Windows.Forms.AccessibleObject
			' Only index 0 exists, matching AccessibleChildCount of 1. Any other index returns
			' Nothing.
			If index = 0 Then
				' Very occassionally, we try to get an accessibleobject as we're getting
				' cleaned up. In this situation we may have already disposed the parent
				' tool so the parent toolbar tool would be null. In this case we want
				' to use the underlying TextBoxTool as the owner.
				'
				Dim parentTool As ToolBase = Me.AttachedParentTool
				If parentTool Is Nothing Then
					parentTool = Me
				End If

				' Cache AccessibleObject. IOIP registers and unregisters the accessibility object between activations
				' and deactivations. Need to cache it so that the internal state is maintained.
				'
				If Me.editorAccessibleObject Is Nothing OrElse _
					Me.editorAccessibleObject.Parent IsNot parentTool.AccessibilityObject Then
					' The object is rebuilt only when there is none yet or its parent is no longer
					' the current parent tool's accessibility object. Otherwise the cached object
					' and its state are kept.
					Me.editorAccessibleObject = Me.Editor.CreateAccessibilityInstance(parentTool.AccessibilityObject, Me.ToolbarsManagerInControl.EmbeddableEditorOwner, parentTool)
				End If

				Return Me.editorAccessibleObject
			End If

			Return Nothing
		End Function

#End Region 'GetAccessibleChild

#Region "GetObjectData"

		''' <summary>
		''' Populates a <see cref="T:System.Runtime.Serialization.SerializationInfo"></see> with the data needed to serialize the target object.
		''' </summary>
		''' <param name="info">The <see cref="T:System.Runtime.Serialization.SerializationInfo"></see> to populate with data.</param>
		''' <param name="context">The destination (see <see cref="T:System.Runtime.Serialization.StreamingContext"></see>) for this serialization.Note: The entire object graph is not walked. The appropriate target object for the StreamingContext should be determined by the method using this interface.</param>
		''' <exception cref="T:System.Security.SecurityException">The caller does not have the required permission. </exception>
		''' <PermissionSet><IPermission class="System.Security.Permissions.SecurityPermission, mscorlib, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089" version="1"><Assertion Unrestricted="true"/></IPermission></PermissionSet>
		Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			' Base data comes first. Each extra value is written only where its ShouldSerialize
			' agrees, under the names the serialization constructor reads back. Every
			' ShouldSerialize here requires IsRootTool, so other instances write none of these
			' values.
			MyBase.GetObjectData(info, context)

			' if we're serializing then we do not want to reset any
			' values that are in the process of being serialized so we 
			' will always call the specific ShouldSerialize to decide if
			' we want to serialize the value or not.

			If Me.ShouldSerializeCharacterCasing() Then
				Utils.SerializeProperty(info, "CharacterCasing", Me.CharacterCasing)
			End If
			If Me.ShouldSerializeEditAppearance() Then
				' The holder is written rather than the appearance, because the constructor reads
				' back an AppearanceHolder.
				Utils.SerializeProperty(info, "EditAppearance", Me.ExtraSharedProps.editAppearanceHolder)
			End If
			If Me.ShouldSerializeLocked() Then
				Utils.SerializeProperty(info, "Locked", Me.Locked)
			End If
			If Me.ShouldSerializeMaxLength() Then
				Utils.SerializeProperty(info, "MaxLength", Me.MaxLength)
			End If
			If Me.ShouldSerializePasswordChar() Then
				Utils.SerializeProperty(info, "PasswordChar", Me.PasswordChar)
			End If
			If Me.ShouldSerializeText() Then
				' Me.Text returns the live editor text while editing, so an edit in progress is
				' what gets written.
				Utils.SerializeProperty(info, "Text", Me.Text)
			End If
			If Me.ShouldSerializeVerticalDisplayStyle() Then
				Utils.SerializeProperty(info, "VerticalDisplayStyle", Me.VerticalDisplayStyle)
			End If

		End Sub

#End Region 'GetObjectData

#Region "GetToolbarUIElement"

		''' <summary>
		''' Returns the UIElement that is typically used to represent the tool.
		''' </summary>
		''' <param name="tool">Tool for which a UIElement will be returned.</param>
		''' <param name="parentElement">The parent UIElement for the returned element.  This can be null.</param>
		''' <param name="previousElement">The UIElement which was previously used to represent the tool instance.  This can be null if a previous element wasn't used.  If it is not null, then the element can be checked before returning, and reused if possible.</param>
		''' <returns>An embeddable UIElement.  If the element is derived from ToolUIElementBase, then the ToolUIElementBase.IsMouseOverTool property will be set to true.</returns>
		''' <param name="drawAsActive">Flag that indicates if the style should draw the element as if the mouse is over it.</param>
		''' <param name="drawAsPressed">Flag that inication if the style should draw the element as if it is pressed.</param>
		''' <seealso cref="Infragistics.Win.UIElement"/>
		''' <seealso cref="ToolUIElementBase"/>
		''' <seealso cref="Infragistics.Win.UltraWinToolbars.ToolUIElementBase.IsMouseOverTool"/>
		Protected Overrides Function GetToolbarUIElement(ByVal tool As ToolBase, ByVal parentElement As UIElement, ByVal previousElement As UIElement, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean) As UIElement

			Dim toolbar As UltraToolbar = Me.OwningToolbarInternal
			Debug.Assert(Not Nothing Is toolbar, "We don't appear to have an owning toolbar so we don't know which ui element to use so skip this tool")

			If (Nothing Is toolbar) Then
				Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_1"))
			End If

			' try to reuse the existing buttonuielement
			'
			Dim toolElement As TextBoxToolUIElement = Nothing

			' Reuse requires the exact TextBoxToolUIElement type, not a subclass, and the same
			' parent. Otherwise a new element is built.
			If (Not (previousElement Is Nothing) AndAlso _
				previousElement.GetType() Is GetType(TextBoxToolUIElement)) Then
				toolElement = TryCast(previousElement, TextBoxToolUIElement)
			End If

			If toolElement Is Nothing OrElse toolElement.Parent IsNot parentElement Then
				toolElement = New TextBoxToolUIElement(parentElement, tool)
			Else
				toolElement.InitializeElement(tool)
			End If

			Return toolElement

		End Function

		''' <summary>
		''' Returns the type of UIElement that represents the Tool.
		''' </summary>
		Protected Friend Overrides Function GetToolbarUIElementType() As System.Type
			Return GetType(TextBoxToolUIElement)
		End Function

#End Region 'GetToolbarUIElement

#Region "GetVerticalToolbarUIElement"

		''' <summary>
		''' Returns the UIElement that is typically used to represent the tool when the UltraToolbar is docked vertically.
		''' </summary>
		''' <param name="tool">Tool for which a UIElement will be returned.</param>
		''' <param name="parentElement">The parent UIElement for the returned element.  This can be null.</param>
		''' <param name="previousElement">The UIElement which was previously used to represent the tool instance.  This can be null if a previous element wasn't used.  If it is not null, then the element can be checked before returning, and reused if possible.</param>
		''' <returns>An embeddable UIElement.  If the element is derived from ToolUIElementBase, then the ToolUIElementBase.IsMouseOverTool property will be set to true.</returns>
		''' <param name="drawAsActive">Flag that indicates if the style should draw the element as if the mouse is over it.</param>
		''' <param name="drawAsPressed">Flag that inication if the style should draw the element as if it is pressed.</param>
		''' <seealso cref="Infragistics.Win.UIElement"/>
		''' <seealso cref="ToolUIElementBase"/>
		''' <seealso cref="Infragistics.Win.UltraWinToolbars.ToolUIElementBase.IsMouseOverTool"/>
		Protected Overrides Function GetVerticalToolbarUIElement(ByVal tool As ToolBase, ByVal parentElement As UIElement, ByVal previousElement As UIElement, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean) As UIElement

			Dim toolbar As UltraToolbar = Me.OwningToolbarInternal
			Debug.Assert(Not Nothing Is toolbar, "We don't appear to have an owning toolbar so we don't know which element to use so skip this tool")

			If (Nothing Is toolbar) Then
				Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_1"))
			End If

			' try to reuse the existing buttonuielement
			'
			Dim buttonElement As ButtonToolUIElement = TryCast(previousElement, ButtonToolUIElement)

			If buttonElement Is Nothing OrElse buttonElement.Parent IsNot parentElement Then
				buttonElement = New ButtonToolUIElement(parentElement, tool, UIElementButtonType.PushButton)
			Else

				' Preserve the pressed state when reusing elements.
				'
				If buttonElement.IsMouseDownAndOver Then
					' The raised flag feeds ResolveAppearance below, so a reused element keeps its
					' pressed look.
					drawAsPressed = True
				End If

				buttonElement.InitializeElement(tool)

			End If

			' default the image to null in case we don't have one but had some image
			' currently npopulated
			buttonElement.Image = Nothing

			Dim appearance As New AppearanceData
			Dim requestedPropertiesForImage As AppearancePropFlags = AppearancePropFlags.ImageHAlign Or AppearancePropFlags.ImageVAlign Or AppearancePropFlags.Image
			Dim image As Image = Nothing

			Me.ResolveAppearance(appearance, requestedPropertiesForImage, drawAsActive, drawAsPressed)

			' check for image.
			'
			If Not (appearance.Image Is Nothing) Then
				image = appearance.GetImage(Me.ImageList)
			End If

			' Falls back to the manager's default vertical text box bitmap. With no manager there
			' is no image, and the button shows none.
			If Nothing Is image Then
				image = Me.DefaultImage
			End If

			If Not (image Is Nothing) Then

				buttonElement.Image = image
				buttonElement.ImagePadding = New Size(ToolBase.DEFAULT_IMAGE_PADDING, ToolBase.DEFAULT_IMAGE_PADDING)
				buttonElement.ScaledImageSize = Me.ImageSizeToolbarResolved
				' The manager decides scaling from the image's size and the resolved toolbar image
				' size.
				buttonElement.ScaleImage = IIf(Me.ToolbarsManager.ShouldScaleImage(image.Size, buttonElement.ScaledImageSize), ScaleImage.Always, ScaleImage.Never)
				buttonElement.ReserveShadowSpace = True
				buttonElement.ImageAndTextElement.ImageElement.ColorMaps = Me.GetColorRemapTable(appearance.Image, True)
			End If

			Return buttonElement

		End Function

		''' <summary>
		''' Returns the type of UIElement that represents the Tool when the UltraToolbar is docked vertically.
		''' </summary>
		Protected Friend Overrides Function GetVerticalToolbarUIElementType() As System.Type
			Return GetType(ButtonToolUIElement)
		End Function

#End Region 'GetVerticalToolbarUIElement

#Region "Initialize"

		''' <summary>
		''' Initialize routine that allows the Tool to initialize its state from other Tool objects within the ToolsCollection
		''' </summary>
		''' <param name="parentCollection">The ToolsCollection that contains this Tool.</param>
		Protected Friend Overrides Sub Initialize(ByVal parentCollection As ToolsCollectionBase)
			MyBase.Initialize(parentCollection)

			' Since serialization no longer occurs using the design time code in
			' CodeDomSerializer, we need a way to preserve the de-serialized
			' data and not loose it upon initialization.
			'
			If Not Me.m_serializedProps Is Nothing Then
				' Buffered deserialized values reach the shared block only here, once the tool
				' sits in a collection. Fields are written directly, so loading runs no
				' VerifyCanBeModified, raises no notification and fires no ToolValueChanged.
				Me.ExtraSharedProps.m_characterCasing = Me.m_serializedProps.m_characterCasing
				Me.ExtraSharedProps.editAppearanceHolder = Me.m_serializedProps.editAppearanceHolder
				Me.ExtraSharedProps.m_locked = Me.m_serializedProps.m_locked
				Me.ExtraSharedProps.m_maxLength = Me.m_serializedProps.m_maxLength
				Me.ExtraSharedProps.m_passwordChar = Me.m_serializedProps.m_passwordChar
				Me.ExtraSharedProps.m_text = Me.m_serializedProps.m_text
				Me.ExtraSharedProps.m_verticalDisplayStyle = Me.m_serializedProps.m_verticalDisplayStyle

				If Not Me.ExtraSharedProps.editAppearanceHolder Is Nothing Then
					' Assigning the holder field skips the EditAppearance getter, which is what
					' normally hooks SubObjectPropChanged. Without this line, edits to a loaded
					' appearance would go unreported.
					AddHandler Me.ExtraSharedProps.editAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				' Clearing the buffer makes later Initialize calls skip the copy and leave current
				' values alone.
				Me.m_serializedProps = Nothing
			End If

			' Initialize appearance collection.
			'
			If Not Me.ToolbarsManager Is Nothing AndAlso _
				Not Me.ExtraSharedProps.editAppearanceHolder Is Nothing Then

				' Links the holder to the manager's appearance collection. A tool with no manager
				' keeps an unlinked holder until a later Initialize or a read of EditAppearance.
				Me.ExtraSharedProps.editAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
			End If
		End Sub

#End Region 'Initialize

#Region "InitializeFrom"

		''' <summary>
		''' Copies the specified tool's properties to this tool
		''' </summary>
		''' <param name="sourceTool">Tool to copy properties from.</param>
		''' <param name="cloneNewInstance">Flag that indicates if the current instance shared prop data should be used or replaced by the sources.</param>
		Protected Friend Overrides Sub InitializeFrom(ByVal sourceTool As ToolBase, ByVal cloneNewInstance As Boolean)

			MyBase.InitializeFrom(sourceTool, cloneNewInstance)

			Dim textBoxTool As TextBoxTool = TryCast(sourceTool, TextBoxTool)
			' A source that is not a TextBoxTool contributes only base properties.
			If Not TypeOf sourceTool Is TextBoxTool Then
				Return
			End If

			' When cloneNewInstance is true, nothing extra is copied here. Otherwise each value is
			' copied field by field, bypassing VerifyCanBeModified and notifications. A source
			' without a holder leaves this tool's holder as it was.
			If Not cloneNewInstance Then

				If Not textBoxTool.ExtraSharedProps.editAppearanceHolder Is Nothing Then
					Me.ExtraSharedProps.editAppearanceHolder = textBoxTool.ExtraSharedProps.editAppearanceHolder.Clone()
				End If

				Me.ExtraSharedProps.m_characterCasing = textBoxTool.ExtraSharedProps.CharacterCasing
				Me.ExtraSharedProps.m_passwordChar = textBoxTool.ExtraSharedProps.PasswordChar
				Me.ExtraSharedProps.m_text = textBoxTool.ExtraSharedProps.Text
				Me.ExtraSharedProps.m_locked = textBoxTool.ExtraSharedProps.Locked
				Me.ExtraSharedProps.m_maxLength = textBoxTool.ExtraSharedProps.MaxLength
				Me.ExtraSharedProps.m_verticalDisplayStyle = textBoxTool.ExtraSharedProps.VerticalDisplayStyle
			End If
		End Sub

#End Region 'InitializeFrom

#Region "MinimumSize"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Overrides ReadOnly Property MinimumSize() As System.Drawing.Size
			Get
				If Me.IsVertical Then
					Return CalculateLogicalSizeOfToolInstanceAsButton()
				End If

				' A toolbar instance that hides its caption needs only the base minimum.
				If Me.OwnerIsToolbarInternal AndAlso Not Me.OwningToolbarInternal Is Nothing AndAlso Not Me.InstanceDisplaysText Then
					Return MyBase.MinimumSize
				End If

				Dim appearance As AppearanceData
				Dim requestedProperties As AppearancePropFlags
				Dim textSize As Size
				Dim toolSize As Size

				appearance = New AppearanceData
				requestedProperties = AppearancePropFlags.FontData
				Me.ResolveAppearance(True, appearance, requestedProperties, Me.DrawAsActive, Me.IsPressed)
				toolSize = Size.Empty
				Dim buttonCaption As String = Me.CaptionResolved
				If Not buttonCaption Is Nothing AndAlso buttonCaption.Length > 0 Then
					textSize = Me.ToolbarsManager.MeasureString(appearance, Nothing, buttonCaption)
				Else
					textSize = Me.ToolbarsManager.MeasureString(appearance, Nothing, "Wy")
					textSize.Width = 0
				End If
				' Width is caption width plus label padding plus 10, never below
				' MINIMUM_TEXTBOX_WIDTH (16). A 40-wide caption with padding 4 gives 54. No
				' caption with padding 4 gives 14, which is raised to 16. Height is the text
				' height alone.
				toolSize.Width += textSize.Width + Me.ToolbarsManager.Metrics.EditorLabelPadding
				toolSize.Width += 10
				toolSize.Height = textSize.Height
				toolSize.Width = System.Math.Max(toolSize.Width, TextBoxTool.MINIMUM_TEXTBOX_WIDTH)

				Return toolSize
			End Get
		End Property

#End Region 'MinimumSize

#Region "OnSubObjectPropChanged"

		''' <summary>
		''' Synchronizes the overrides properties affected by the changes to its sub objects.
		''' </summary>
		''' <param name="propChange">Provides information about the specified PropChange</param>
		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)

			' HasEditAppearance is tested first because it guarantees the holder exists before
			' RootAppearance is read. Edit appearance changes are reported as EditAppearance, and
			' all others go to the base.
			If Me.HasEditAppearance AndAlso propChange.Source Is Me.ExtraSharedProps.editAppearanceHolder.RootAppearance Then
				Me.NotifyPropChange(PropertyIds.EditAppearance, propChange)
			Else
				MyBase.OnSubObjectPropChanged(propChange)
			End If
		End Sub

#End Region 'OnSubObjectPropChanged

#Region "ResolveAppearancePhase"

		Protected Overrides Sub ResolveAppearancePhase(ByVal phase As ToolBase.AppearanceResolutionPhase, ByVal manager As UltraToolbarsManager, ByVal menuSettings As MenuSettings, ByVal toolbarSettings As ToolbarSettings, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal editArea As Boolean, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean, ByVal largeImages As Boolean)
			' Acts only in the core phase from the tool, and only in horizontal layout. Vertical
			' buttons resolve like any other tool.
			If phase = ToolBase.AppearanceResolutionPhase.CoreAppearanceFromTool AndAlso Not Me.IsVertical Then
				' The flag is cleared after the merge. An edit appearance back color therefore
				' still applies, while later phases, the tool's own appearance included, cannot
				' supply one to the edit area.
				If editArea Then
					If Me.HasEditAppearance Then
						Me.EditAppearance.MergeData(appearance, requestedProps)
					End If

					' make sure we defaulted the background since we dont want to use the data 
					' in whe tool appearance
					requestedProps = requestedProps And Not AppearancePropFlags.BackColor
				End If
			End If

			MyBase.ResolveAppearancePhase(phase, manager, menuSettings, toolbarSettings, appearance, requestedProps, editArea, drawAsActive, drawAsPressed, largeImages)
		End Sub

#End Region 'ResolveAppearancePhase

#Region "ShouldSerializeWidthProperties"

		''' <summary>
		''' Specifies if the collection should contain all tools.  The default is True.
		''' </summary>
		Protected Friend Overrides ReadOnly Property ShouldSerializeWidthProperties() As Boolean
			Get
				Return True
			End Get
		End Property

#End Region 'ShouldSerializeWidthProperties

#End Region 'Overridden Methods

#Region "TextBoxToolExtraSharedProps"

		''' <summary>
		''' Holds the values shared by all instances of one tool. owningTool is checked by
		''' VerifyCanBeModified and raises the change notifications.
		''' </summary>
		Private Class TextBoxToolExtraSharedProps
			Inherits SubObjectBase

			Private owningTool As TextBoxTool = Nothing

			' Public ReadOnly Props provide access to these members
			Friend m_characterCasing As System.Windows.Forms.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
			Friend editAppearanceHolder As AppearanceHolder = Nothing
			Friend m_passwordChar As String = String.Empty
			Friend m_text As String = String.Empty
			Friend m_locked As Boolean = False
			Friend m_maxLength As Integer = 0
			Friend m_verticalDisplayStyle As VerticalDisplayStyle = Infragistics.Win.UltraWinToolbars.VerticalDisplayStyle.ShowAsButton

			Private m_editorContext As Object = Nothing

			Friend Sub New(ByVal owningTool As TextBoxTool)
				Me.owningTool = owningTool
			End Sub

#Region "CharacterCasing"

			Friend Property CharacterCasing() As System.Windows.Forms.CharacterCasing
				Get
					Return Me.m_characterCasing
				End Get
				Set(ByVal Value As System.Windows.Forms.CharacterCasing)
					' VerifyCanBeModified runs before the enum check. An undefined value throws
					' InvalidEnumArgumentException and leaves the field unchanged. An unchanged
					' value skips both checks.
					If Value <> Me.m_characterCasing Then

						' Call VerifyCanBeModified on the owning ToolsCollection
						'
						Me.owningTool.VerifyCanBeModified()

						If Not System.Enum.IsDefined(GetType(System.Windows.Forms.CharacterCasing), Value) Then
							Throw New System.ComponentModel.InvalidEnumArgumentException( _
								SR.GetString("LE_V2_Exception_115"))
						End If

						Me.m_characterCasing = Value
						Me.owningTool.CallNotifyPropChange(PropertyIds.CharacterCasing)
					End If
				End Set
			End Property

#End Region 'CharacterCasing

#Region "EditAppearance"

			Friend Property EditAppearance() As AppearanceBase
				Get

					' The first read allocates the holder and hooks its change handler.
					' HasEditAppearance tests for an appearance without allocating.
					If (Me.editAppearanceHolder Is Nothing) Then
						Me.editAppearanceHolder = New AppearanceHolder

						AddHandler Me.editAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					' Initialize appearance collection.
					'
					If Not Me.owningTool.ToolbarsManager Is Nothing Then
						Me.editAppearanceHolder.Collection = Me.owningTool.ToolbarsManager.Appearances
					End If
					Return Me.editAppearanceHolder.Appearance
				End Get
				Set(ByVal Value As AppearanceBase)
					Dim holder As AppearanceHolder = Me.editAppearanceHolder

					' Skips the write when the same appearance is already held. Otherwise the
					' holder is allocated as in the getter, and EditAppearance is notified.
					If holder Is Nothing OrElse _
						Not holder.HasAppearance OrElse _
						 (Not Value Is holder.Appearance) Then
						If (Me.editAppearanceHolder Is Nothing) Then
							Me.editAppearanceHolder = New AppearanceHolder

							AddHandler Me.editAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
						End If

						' Initialize appearance collection.
						'
						If Not Me.owningTool.ToolbarsManager Is Nothing Then
							Me.editAppearanceHolder.Collection = Me.owningTool.ToolbarsManager.Appearances
						End If
						Me.editAppearanceHolder.Appearance = Value
						Me.owningTool.CallNotifyPropChange(PropertyIds.EditAppearance)
					End If
				End Set
			End Property

			Friend ReadOnly Property HasEditAppearance() As Boolean
				Get
					Return Not Me.editAppearanceHolder Is Nothing AndAlso Me.editAppearanceHolder.HasAppearance
				End Get
			End Property

			Friend Function ShouldSerializeEditAppearance() As Boolean
				Return Me.HasEditAppearance AndAlso Me.editAppearanceHolder.ShouldSerialize()
			End Function

			Friend Sub ResetEditAppearance()
				' Does nothing, not even notify, when no appearance is held.
				If Me.HasEditAppearance Then
					Me.editAppearanceHolder.Reset()
					Me.owningTool.CallNotifyPropChange(PropertyIds.EditAppearance)
				End If
			End Sub

#End Region 'EditAppearance

#Region "EditorContext"

			Friend Property EditorContext() As Object
				Get
					Return Me.m_editorContext
				End Get
				Set(ByVal Value As Object)
					Me.m_editorContext = Value
				End Set
			End Property

#End Region 'EditorContext

#Region "Locked"

			Friend Property Locked() As Boolean
				Get
					Return Me.m_locked
				End Get
				Set(ByVal Value As Boolean)
					If Value <> Me.m_locked Then

						' Call VerifyCanBeModified on the owning ToolsCollection
						'
						Me.owningTool.VerifyCanBeModified()
						Me.m_locked = Value
						Me.owningTool.CallNotifyPropChange(PropertyIds.Locked)
					End If
				End Set
			End Property

#End Region 'Locked

#Region "MaxLength"

			Friend Property MaxLength() As Integer
				Get
					Return Me.m_maxLength
				End Get
				Set(ByVal Value As Integer)
					If Value <> Me.m_maxLength Then

						' Call VerifyCanBeModified on the owning ToolsCollection
						'
						Me.owningTool.VerifyCanBeModified()
						Me.m_maxLength = Value
						Me.owningTool.CallNotifyPropChange(PropertyIds.MaxLength)
					End If
				End Set
			End Property

#End Region 'MaxLength

#Region "PasswordChar"

			Friend Property PasswordChar() As String
				Get
					Return Me.m_passwordChar
				End Get
				Set(ByVal Value As String)
					' At most one character is allowed. Nothing and empty are both accepted.
					If (Not Value Is Nothing AndAlso Value <> String.Empty AndAlso Value.Length > 1) Then
						Throw New System.ArgumentException( _
						SR.GetString("LE_V2_Exception_111"))
					End If

					' VerifyCanBeModified runs only for a real change.
					If Not String.Equals(Me.m_passwordChar, Value) Then
						' Call VerifyCanBeModified on the owning ToolsCollection
						'
						Me.owningTool.VerifyCanBeModified()
						Me.m_passwordChar = Value
						Me.owningTool.CallNotifyPropChange(PropertyIds.PasswordChar)
					End If
				End Set
			End Property

#End Region 'PasswordChar

#Region "Text"

			''' <summary>
			''' Read-only, so writes go through SetText or straight to the Friend field.
			''' </summary>
			Friend ReadOnly Property Text() As String
				Get
					Return Me.m_text
				End Get
			End Property

			''' <summary>
			''' Sets the text value and fires the Value Changed event on the manager
			''' </summary>
			''' <param name="value"></param>
			''' <param name="tool"></param>
			Friend Sub SetText(ByVal value As String, ByVal tool As TextBoxTool)
				' VerifyCanBeModified runs before the field changes, so a refused change keeps the
				' old text and raises nothing. ToolValueChanged fires only for a real change, and
				' only when a manager exists. The event carries the tool passed in, which may be
				' an instance other than the owning root tool.
				Dim textChanged As Boolean = Not String.Equals(Me.m_text, value)

				If textChanged Then
					' verify the tool can be changed
					Me.owningTool.VerifyCanBeModified()
					Me.m_text = value
					Me.owningTool.CallNotifyPropChange(PropertyIds.Text)

					If Me.owningTool.ToolbarsManager IsNot Nothing Then
						Me.owningTool.ToolbarsManager.FireEvent(ToolbarEventIds.ToolValueChanged, New ToolEventArgs(tool))
					End If
				End If
			End Sub

#End Region 'Text

#Region "VerticalDisplayStyle"

			Friend Property VerticalDisplayStyle() As VerticalDisplayStyle
				Get
					Return Me.m_verticalDisplayStyle
				End Get
				Set(ByVal Value As VerticalDisplayStyle)
					If Value <> Me.m_verticalDisplayStyle Then

						Me.owningTool.VerifyCanBeModified()

						' An undefined value throws after VerifyCanBeModified and leaves the field
						' unchanged.
						If Not System.Enum.IsDefined(GetType(VerticalDisplayStyle), Value) Then
							Throw New System.ComponentModel.InvalidEnumArgumentException( _
							SR.GetString("LE_V2_Exception_51"))

						End If

						Me.m_verticalDisplayStyle = Value
						Me.owningTool.CallNotifyPropChange(PropertyIds.VerticalDisplayStyle)
					End If
				End Set
			End Property

#End Region 'VerticalDisplayStyle

		End Class

#End Region 'TextBoxToolExtraSharedProps

#Region "TextBoxToolConverter"

		Public Class TextBoxToolConverter
			Inherits ExpandableObjectConverter

			Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean

				If (destinationType Is GetType(InstanceDescriptor)) Then
					Return True
				End If

				Return MyBase.CanConvertTo(context, destinationType)
			End Function ' CanConvertTo

			Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object

				Dim ctor As ConstructorInfo
				Dim textBoxToolValue As TextBoxTool

				' Designer code recreates the tool through New(key). False marks the descriptor
				' incomplete, so the remaining properties are written as separate statements.
				If (destinationType Is GetType(InstanceDescriptor)) Then
					ctor = GetType(TextBoxTool).GetConstructor(New Type() {GetType(String)})
					textBoxToolValue = CType(value, TextBoxTool)

					Return New InstanceDescriptor(ctor, New Object() {textBoxToolValue.Key}, False)


				End If

				Return MyBase.ConvertTo(context, culture, value, destinationType)
			End Function ' ConvertTo

		End Class ' TextBoxToolConverter 


#End Region 'TextBoxToolConverter

#Region "Property Procedures"

#Region "DEFAULT_TEXTBOX_WIDTH/MINIMUM_TEXTBOX_WIDTH"

		''' <summary>
		''' The default width is the horizontal DefaultSize width. The minimum width is the floor
		''' MinimumSize enforces.
		''' </summary>
		Friend Shared ReadOnly DEFAULT_TEXTBOX_WIDTH As Integer = 90
		Friend Shared ReadOnly MINIMUM_TEXTBOX_WIDTH As Integer = 16

#End Region 'DEFAULT_TEXTBOX_WIDTH/MINIMUM_TEXTBOX_WIDTH

#Region "ExtraSharedPropsCount"

		''' <summary>
		''' Specifies the number of extra shared props for the ToolBase.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Protected Overrides ReadOnly Property ExtraSharedPropsCount() As Integer
			Get
				' Adds one slot after the base's slots, at index MyBase.ExtraSharedPropsCount, for
				' ExtraSharedProps.
				Return MyBase.ExtraSharedPropsCount + 1

			End Get
		End Property

#End Region 'ExtraSharedPropsCount

#End Region 'Property Procedures

#Region "Private Methods"

#Region "ExtraSharedProps"

		''' <summary>
		''' Creates this tool's extra block on first use, in slot MyBase.ExtraSharedPropsCount. That
		''' is the single slot that ExtraSharedPropsCount adds, so the two must stay in step.
		''' </summary>
		Private ReadOnly Property ExtraSharedProps() As TextBoxToolExtraSharedProps
			Get
				' If the extra shared props haven't yet been created, create a new
				' block of extra shared props and call set it. The SetExtraSharedProps
				' will make a copy of the extra shared props and figure which tool
				' is locked and in what way to figure out how to reset the extra
				' shared props. If the tool is not locked, then it ends up just
				' cleaning up the copy thats passed in. If the tool is locked
				' then it resets its props to point to the locking tool's props.
				If Nothing Is Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount) Then
					Dim props As TextBoxToolExtraSharedProps

					' See if the root tool has the extra shared props.
					If Not Me.SharedProps.RootTool Is Nothing Then
						' When a root tool exists, it owns the new block. VerifyCanBeModified and
						' change notifications from any instance then go through the root tool.
						props = New TextBoxToolExtraSharedProps(TryCast(Me.SharedProps.RootTool, TextBoxTool))
					Else
						props = New TextBoxToolExtraSharedProps(Me)
					End If

					Me.SetExtraSharedProps(props, MyBase.ExtraSharedPropsCount)
				End If

				' The slot is read back rather than returning the local, because
				' SetExtraSharedProps decides which block ends up in the slot.
				Return CType(Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount), TextBoxToolExtraSharedProps)
			End Get
		End Property

#End Region 'ExtraSharedProps

#End Region 'Private Methods

	End Class
End Namespace
