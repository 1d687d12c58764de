#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Win

#End Region ' Imports

Namespace Infragistics.Win.UltraWinToolbars

#Region "ComboBoxTool Class"

	''' <summary>
	''' ComboBoxTool object represents a combobox
	''' </summary>
	<
	Serializable,
	TypeConverter(GetType(ComboBoxTool.ComboBoxToolConverter))
	> _
	Public Class ComboBoxTool
        Inherits Infragistics.Win.UltraWinToolbars.TextBoxTool
		Implements ISerializable

#Region "Member Variables"

		Private serializedPropsField As ComboBoxToolExtraSharedProps = Nothing

		Friend Shared ReadOnly DEFAULT_COMBOBOX_WIDTH As Integer = 100
		Friend Shared ReadOnly DROPDOWN_ARROW_WIDTH As Integer = 12

#End Region ' Member Variables

#Region "Constructor"

		Public Sub New(ByVal key As String)
            MyBase.New(key)

			AddHandler Me.SubObjectPropChanged, Me.SubObjectPropChangeHandler
		End Sub ' New

#End Region ' Constructor

#Region "Deserialization Constructor"

		' Implemented deserialization constructor since ISerializable is implemented.
		'
		''' <summary>
		''' Constructor used to deserialize tool
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

			' Objects are different with AppStyling. We need to serialize into 
			' the object hierarchy and then patch it up in the Initialize method
			'
			Me.serializedPropsField = Nothing

			' Get the Properties of the Control.
			For Each entry As SerializationEntry In info
				Select Case entry.Name

					Case "AutoComplete"
						Me.SerializedProps.autoCompleteField = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), Me.SerializedProps.AutoComplete), Boolean)
						Exit Select
					Case "DropDownStyle"
						Me.SerializedProps.dropDownStyleField = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DropDownStyle), Me.SerializedProps.DropDownStyle), DropDownStyle)
						Exit Select
					Case "ValueList"
						Me.SerializedProps.valueListField = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(ValueList), Nothing), ValueList)
						Exit Select
					Case "Value"
						Me.SerializedProps.toolValue = Infragistics.Shared.Serialization.Utils.DeserializeObjectProperty(entry)
						Exit Select
				End Select
			Next entry
		End Sub
#End Region ' Deserialization Constructor

#Region "Properties"


#Region "AutoComplete"

		''' <summary>
		''' Returns or sets a boolean value that determines whether the combo box provides automatic completion of text entries. (Inherited from TextBoxTool)
		''' </summary>
		''' <remarks>
		''' <para class="body">When AutoComplete is enabled, the part of a list item matching the current text entry is highlighted, and remaining text is added to the edit string. For example, typing &quot;D&quot; will result in &quot;Denmark&quot; in the edit region and the &quot;enmark&quot; portion will be selected. Continuing to type &quot;e&quot; will result in &quot;Den&quot;; the &quot;n&quot; is automatically added to the string, and the selected text changes to &quot;mark&quot;.</para>
		''' <para class="body">The AutoComplete property also controls how keystrokes are interpreted in a ComboBoxTool or EditorWithNumeric when using the Up and Down arrow keys. When the AutoComplete property is True then pressing the up and down arrow keys will cycle through all the items in the value list. When the AutoComplete property is false then pressing the up and down keys will scroll the list of items and select the next item in the list. If the DropDownStyle property is set to DropDown or DropDownList then pressing the up and down keys will result in the dropdown being opened and the current item in the list will be selected.</para>
		''' <para class="note"><b>Note:</b> the AutoComplete functionality will not work if embedded in a ComboBoxTool, EditorWithText or EditorWithMask. To get AutoComplete functionality in these controls please use a ComboBoxTool.</para>
		''' </remarks>
		''' <seealso cref="EmbeddableTextBoxBase.AutoComplete"/>
		<LocalizedDescription("LD_ComboBoxTool_P_AutoComplete"), LocalizedCategory("LC_Behavior")> _
		Public Property AutoComplete() As Boolean
			Get
				Return Me.ExtraSharedProps.AutoComplete
			End Get
			Set(ByVal value As Boolean)
				Me.ExtraSharedProps.AutoComplete = value
			End Set
		End Property

		''' <summary>
		''' Returns a value indicating if the AutoComplete property should be serialized.
		''' </summary>
		Protected Friend Overridable Function ShouldSerializeAutoComplete() As Boolean
			Return Me.IsRootTool AndAlso Not Me.AutoComplete = Me.AutoCompleteDefaultValue
		End Function

		''' <summary>
		''' Resets the property to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAutoComplete()
			Me.AutoComplete = Me.AutoCompleteDefaultValue
		End Sub

#End Region ' AutoComplete

#Region "DefaultSize (Inherited from ToolBase)"

		''' <summary>
		''' The tool's default size as defined by the tool type. (Inherited from ToolBase)
		''' </summary>
		''' <remarks>
		''' <p class="body">If the Tool type uses the Tool Instance size, this property can be used as the edit field width for ComboBox tools or NumericUpDown tools etc.</p>
		''' </remarks>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Overrides ReadOnly Property DefaultSize() As Size
			Get

				If Me.IsVertical Then
					Return MyBase.DefaultSize
				End If

				Return New Size(ComboBoxTool.DEFAULT_COMBOBOX_WIDTH, ToolBase.DEFAULT_TOOL_HEIGHT)
			End Get
		End Property ' DefaultSize

#End Region ' DefaultSize

#Region "DropDownStyle"

		''' <summary>
		''' Returns or sets a value specifying the appearance and functionality of a combobox. (Inherited from TextBoxTool)
		''' </summary>
		''' <seealso cref="EmbeddableEditorBase.DropDownStyle"/>
		<LocalizedDescription("LD_ComboBoxTool_P_DropDownStyle"), LocalizedCategory("LC_Appearance")> _
		Public Property DropDownStyle() As DropDownStyle
			Get
				Return Me.ExtraSharedProps.DropDownStyle
			End Get
			Set(ByVal value As DropDownStyle)
				Me.ExtraSharedProps.DropDownStyle = value
			End Set
		End Property

		''' <summary>
		''' Returns a value indicating if the DropDownStyle property should be serialized.
		''' </summary>
		Protected Friend Function ShouldSerializeDropDownStyle() As Boolean
			Return Me.IsRootTool AndAlso Not Me.DropDownStyle = Me.DefaultDropDownStyle
		End Function

		''' <summary>
		''' Resets the property to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetDropDownStyle()
			Me.DropDownStyle = Me.DefaultDropDownStyle
		End Sub
#End Region ' DropDownStyle

#Region "SelectedIndex"

		''' <summary>
		''' Returns or sets a value indicating the selected item's ordinal position in the ComboBoxTool. (Inherited from TextBoxTool)
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property SelectedIndex() As Integer
			Get
				Dim comboEditor As EditorWithCombo = TryCast(Me.Editor, EditorWithCombo)

				Dim tool As ToolBase
				If comboEditor IsNot Nothing AndAlso comboEditor.IsInEditMode Then
					tool = TryCast(comboEditor.ElementBeingEdited.OwnerContext, ToolBase)
					If tool IsNot Nothing AndAlso tool.SharedProps Is Me.SharedProps Then
						Return comboEditor.SelectedIndex
					End If
				End If

				Dim index As Integer = -1
				If Me.EditValue IsNot Nothing Then
					index = CType(Me.ValueList, IValueList).SelectedItemIndex
					CType(Me.ValueList, IValueList).GetText(Me.EditValue, index)
				End If
				Return index
			End Get
			Set(ByVal Value As Integer)
				If Not Value = Me.SelectedIndex Then

					' If we're in edit mode, tell the editor the selection needs to change
					Dim tool As ToolBase
					Dim comboEditor As EditorWithCombo = TryCast(Me.Editor, EditorWithCombo)
					If comboEditor IsNot Nothing AndAlso comboEditor.IsInEditMode Then
						tool = TryCast(comboEditor.ElementBeingEdited.OwnerContext, ToolBase)
						If tool IsNot Nothing AndAlso tool.SharedProps Is Me.SharedProps Then
							comboEditor.SelectedIndex = Value
							Me.NotifyPropChange(PropertyIds.SelectedIndex)
							Return
						End If
					End If

					If Value < 0 Then
						Me.EditValue = Nothing
					Else
						Me.EditValue = CType(Me.ValueList, IValueList).GetValue(Value)
					End If

					Me.NotifyPropChange(PropertyIds.SelectedIndex)
				End If
			End Set
		End Property

		''' <summary>
		''' Resets the property to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetSelectedIndex()
			Me.SelectedIndex = -1
		End Sub

#End Region ' SelectedIndex

#Region "SelectedItem"

		''' <summary>
		''' Returns or sets a value indicating the selected item from the EditorWithCombo. (Inherited from TextBoxTool)
		''' </summary>
		''' <remarks>
		''' <p class="note"><b>Note:</b> if DataFilter property is assigned, then individual ValueListItem objects can't be accessed using this property.</p>
		''' </remarks>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property SelectedItem() As Object
			Get
				If Me.SelectedIndex = -1 Then
					Return Nothing
				End If

				If Me.SelectedIndex < Me.ValueList.ValueListItems.Count Then
					Return Me.ValueList.ValueListItems(Me.SelectedIndex)
				Else
					Return Nothing
				End If
			End Get
			Set(ByVal Value As Object)
				If Value IsNot Me.SelectedItem Then
					If Value Is Nothing Then
						Me.SelectedIndex = -1
					Else
						If Not (TypeOf (Value) Is ValueListItem) Then
                            Throw New ArgumentException(SR.GetString("LE_V2_Exception_116"))
						End If

						Dim index As Integer = Me.ValueList.ValueListItems.IndexOf(Value)

						If index < 0 Then
                            Throw New ArgumentException(SR.GetString("LE_V2_Exception_117"))
						Else
							Me.SelectedIndex = index
						End If
					End If
				End If
			End Set
		End Property ' SelectedItem

#End Region ' SelectedItem

#Region "Value"

		''' <summary>
		''' Returns or sets value associated with the selected item in the ComboBoxTool. (Inherited from TextBoxTool)
		''' </summary>
		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property Value() As Object
            Get
                If Me.IsInEditMode AndAlso Not Me.Editor.IsEnteringEditMode Then

                    ' If the editor's current value is invalid, return a null value.

                    If Me.Editor.IsValid Then

                        Return Me.Editor.Value

                    Else

                        Return Nothing

                    End If

                Else

                    Return Me.ExtraSharedProps.Value

                End If
            End Get
            Set(ByVal value As Object)
                If Me.ExtraSharedProps.Value Is value Then
                    Return
                End If

                If Not Me.IsInEditMode Then
                    ' set the text
                    Dim textBoxTool As TextBoxTool = Me
                    If textBoxTool IsNot Nothing Then
                        Dim valueListItem As ValueListItem = Nothing
                        If value IsNot Nothing Then
                            Dim index As Integer = CType(Me.ValueList, IValueList).SelectedItemIndex
                            CType(Me.ValueList, IValueList).GetText(value, index)
                            If index >= 0 AndAlso index < Me.ValueList.ValueListItems.Count Then
                                valueListItem = Me.ValueList.ValueListItems(index)
                            End If
                        End If

                        If valueListItem IsNot Nothing Then
                            If valueListItem.DisplayText IsNot Nothing Then
                                ' Set the display text of the selected item if (and only if) it has a display text assigned.
                                ' If the display text is null the data value is converted to a string.
                                textBoxTool.InternalSetText(valueListItem.DisplayText)
                            Else
                                textBoxTool.InternalSetText(Infragistics.Shared.Serialization.Utils.ConvertToString(valueListItem.DataValue, True))
                            End If
                        Else
                            textBoxTool.InternalSetText(Infragistics.Shared.Serialization.Utils.ConvertToString(value, True))
                        End If
                    End If
                Else
                    Me.Editor.Value = value
                End If

                ' Set the value for the property on the root tool.
                Me.ExtraSharedProps.SetValue(value, Me)

                If Me.SharedProps IsNot Nothing Then
                    Dim ichoTool As ToolBase
                    For Each ichoTool In Me.SharedProps.ToolInstances
                        Dim ichoElement As UIElement = ichoTool.UIElement
                        If ichoElement IsNot Nothing Then
                            ichoElement.DirtyChildElements()
                        End If
                    Next ichoTool
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns a value indicating if the value property should be serialized.
        ''' </summary>
        Protected Function ShouldSerializeValue() As Boolean
            Return Me.IsRootTool AndAlso Me.ExtraSharedProps.ShouldSerializeValue()
        End Function

#End Region ' Value

#Region "ValueList"

		''' <summary>
		''' Returns or sets the value list of ComboBoxTool.
		''' </summary>
		''' <remarks>
		''' <p class="body">When AutoComplete, DropDownStyle or ValueList property is modified, the height of the ComboBoxTool will change based on the values of the ComboBoxTool's AutoComplete, DropDownStyle and ValueList properties. All other ValueList related properties (i.e. Appearance, DisplayStyle, Columns, SortStyle, ValueListItem etc.) can be accessed via the ValueList property. Therefore you could, for example, assign the ValueList's SortStyle property with the syntax Me.ValueList.SortStyle = Infragistics.Win.SortStyle.Ascending;</p>
		''' </remarks>
		<LocalizedCategory("LC_Data"), LocalizedDescription("LD_ComboBoxTool_P_ValueList")> _
		Public Overridable Property ValueList() As ValueList
			Get
				Return Me.ExtraSharedProps.ValueList
			End Get
			Set(ByVal value As ValueList)
				Me.ExtraSharedProps.ValueList = value
			End Set
		End Property

		''' <summary>
		''' Returns a value indicating if the ValueList property should be serialized.
		''' </summary>
		Protected Function ShouldSerializeValueList() As Boolean
			Return Me.IsRootTool AndAlso Me.ExtraSharedProps.ShouldSerializeValueList()
		End Function

		''' <summary>
		''' Resets the property to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetValueList()
			Me.ValueList = Nothing
		End Sub
#End Region ' ValueList

#End Region ' Properties

#Region "Internal/Proteted Properties"

		' Determines whether the value list items are cloned when this tool is
		' initialized from another tool.
        '
		Protected Friend Overridable ReadOnly Property CloneValueListItems() As Boolean
			Get
				Return True
			End Get
		End Property

        Protected Friend Overridable ReadOnly Property AutoCompleteDefaultValue() As Boolean
            Get
                Return False
            End Get
        End Property
        Protected Friend Overridable ReadOnly Property DefaultDropDownStyle() As Infragistics.Win.DropDownStyle
            Get
                Return Infragistics.Win.DropDownStyle.DropDownList
            End Get
        End Property
        Protected Friend Overrides ReadOnly Property Editor() As Infragistics.Win.EmbeddableEditorBase
            Get
                If Me.ToolbarsManager Is Nothing Then
                    Return Nothing
                End If

                If Not Me.ToolbarsManager.MdiParentManager Is Nothing AndAlso Me.ToolbarsManager.IsMdiMerged Then
                    Return Me.ToolbarsManager.MdiParentManager.ComboEditor
                End If

                Return Me.ToolbarsManager.ComboEditor

            End Get
        End Property

        Protected Friend Overrides Property EditValue() As Object
            Get
                Return Me.Value
            End Get
            Set(ByVal value As Object)
                Me.Value = value
            End Set
        End Property

        Protected Friend Overrides ReadOnly Property EditType() As System.Type
            Get
                Return GetType(Object)
            End Get
        End Property

#End Region ' Internal/Proteted Properties

#Region "Private Properties"

		Private ReadOnly Property SerializedProps() As ComboBoxToolExtraSharedProps
			Get
				If Me.serializedPropsField Is Nothing Then
					Me.serializedPropsField = New ComboBoxToolExtraSharedProps(Me)
				End If

				Return Me.serializedPropsField
			End Get
		End Property

#End Region ' Private Properties

#Region "Methods"

#Region "Reset()"
		''' <summary>
		''' Resets all the values of the object to the default values.
		''' </summary>
		Public Overrides Sub Reset()
			If Me.IsRootTool Then
				Me.ResetAutoComplete()
				Me.ResetDropDownStyle()
				Me.ResetValueList()
			End If

			MyBase.Reset()
		End Sub
#End Region ' Reset()

#Region "GetToolbarUIElement"

        Protected Overrides Function GetToolbarUIElement(ByVal tool As ToolBase, ByVal parentElement As UIElement, ByVal previousElement As UIElement, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean) As UIElement
            ' This should be overriden by all derived concrete classes

            Dim owningToolbar As UltraToolbar = Me.OwningToolbarInternal
            If owningToolbar Is Nothing Then
                Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_1"))
            End If

            ' Attempt to reuse the element.
            '
            Dim comboElement As ComboBoxToolUIElement = Nothing
            If (Not previousElement Is Nothing) AndAlso previousElement.GetType() Is GetType(ComboBoxToolUIElement) Then
                comboElement = TryCast(previousElement, ComboBoxToolUIElement)
            End If

            If comboElement Is Nothing OrElse comboElement.Parent IsNot parentElement Then
                comboElement = New ComboBoxToolUIElement(parentElement, tool)
            Else
                comboElement.InitializeElement(tool)
            End If

            Return comboElement
        End Function ' GetToolbarUIElement

        Protected Friend Overrides Function GetToolbarUIElementType() As System.Type
            Return GetType(ComboBoxToolUIElement)
        End Function

#End Region ' GetToolbarUIElement

#Region "CalculateLogicalSizeOfToolInstance"

        Protected Friend Overrides Function CalculateLogicalSizeOfToolInstance() As Size
            ' In vertical toolbars, the tools display like buttons with
            ' just the button images displayed. That's why root tool's
            ' logical size is calculated assuming button tool.
            '
            If Me.IsVertical Then
                Return Me.CalculateLogicalSizeOfToolInstanceAsButton()
            End If

            Dim size As Size = MyBase.CalculateLogicalSizeOfToolInstance()

            size.Width += ComboBoxTool.DROPDOWN_ARROW_WIDTH

            Return size
        End Function

#End Region ' CalculateLogicalSizeOfToolInstance

#Region "Clone"

		Protected Friend Overrides Function Clone(ByVal cloneNewInstance As Boolean) As ToolBase
            Dim newTool As New ComboBoxTool(Me.Key)
            newTool.InitializeFrom(Me, cloneNewInstance)

            Return newTool
		End Function ' Clone()
#End Region ' Clone

#Region "DefaultAccessibleRole"

		Protected Overrides ReadOnly Property DefaultAccessibleRole() As System.Windows.Forms.AccessibleRole
			Get
				If Me.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList Then
					Return System.Windows.Forms.AccessibleRole.DropList
				Else
					Return System.Windows.Forms.AccessibleRole.ComboBox
				End If
			End Get
		End Property

#End Region ' DefaultAccessibleRole

#Region "DefaultAction"

		Protected Overrides ReadOnly Property DefaultAction() As String
			Get
				If Not Me.EnabledResolved Then
					Return Nothing
				End If

				If Me.IsInEditMode AndAlso Me.Editor.IsDroppedDown Then
					Return SR.GetString("DefaultAction_Popup_Opened")
				End If

				Return SR.GetString("DefaultAction_Popup_Closed")
			End Get
		End Property

#End Region ' DefaultAction

#Region "DoDefaultAction"

		''' <summary>
		''' Invokes the default action of the tool.
		''' </summary>
		Protected Overrides Sub DoDefaultAction()
			If Not Me.EnabledResolved Then
				Return
			End If

			If Me.Editor.IsDroppedDown Then
				Me.Editor.CloseUp()
			Else
				If (Me.OwnerIsToolbarInternal AndAlso Me.OwningToolbarInternal.VisibleResolved) _
				  OrElse (Me.OwnerIsMenuInternal AndAlso Me.OwningMenuInternal.IsOpen) Then
					Me.IsInEditMode = True
					If Me.IsInEditMode Then
						Me.Editor.DropDown()
					End If
				End If
			End If
		End Sub

#End Region ' DoDefaultAction

#Region "ISerializable.GetObjectData"

		''' <exclude/>
		''' <summary>
		''' Implemented to support serialization
		''' </summary>
		''' <param name="info">Serialized data</param>
		''' <param name="context">A StreamingContext that contains contextual information about the source or destination.</param>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
			Me.GetObjectData(info, context)
		End Sub

		''' <exclude/>
		''' <summary>
		''' Implemented to support serialization
		''' </summary>
		''' <param name="info">Serialized data</param>
		''' <param name="context">A StreamingContext that contains contextual information about the source or destination.</param>
		Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			' Call the base method
			MyBase.GetObjectData(info, context)

			If Me.ShouldSerializeAutoComplete() Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AutoComplete", Me.AutoComplete)
			End If

			If Me.ShouldSerializeDropDownStyle() Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "DropDownStyle", Me.DropDownStyle)
			End If

			If Me.ShouldSerializeValueList() Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ValueList", Me.ValueList)
			End If

			If Me.ShouldSerializeValue() Then
				Infragistics.Shared.Serialization.Utils.SerializeObjectProperty(info, "Value", Me.Value)
			End If
		End Sub
#End Region ' ISerializable.GetObjectData

#Region "Initialize"

		Protected Friend Overrides Sub Initialize(ByVal parentCollection As ToolsCollectionBase)
			' Call the base method
			MyBase.Initialize(parentCollection)

			' Patch up the object hierarchy so the deserialized values are
			' moved into the extra shared props
			' 
			If Not Me.serializedPropsField Is Nothing Then
				Me.ExtraSharedProps.autoCompleteField = Me.serializedPropsField.autoCompleteField
				Me.ExtraSharedProps.dropDownStyleField = Me.serializedPropsField.dropDownStyleField
				Me.ExtraSharedProps.toolValue = Me.serializedPropsField.toolValue

				If Not Me.serializedPropsField.valueListField Is Nothing Then
					Me.ExtraSharedProps.valueListField = Me.serializedPropsField.valueListField
					AddHandler Me.ExtraSharedProps.valueListField.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Me.serializedPropsField = Nothing
			End If
		End Sub
#End Region ' Initialize

#Region "InitializeFrom"

		Protected Friend Overrides Sub InitializeFrom(ByVal sourceTool As ToolBase, ByVal cloneNewInstance As Boolean)
            Dim comboSourceTool As ComboBoxTool = TryCast(sourceTool, ComboBoxTool)

			' Call the base method
			MyBase.InitializeFrom(sourceTool, cloneNewInstance)

            If comboSourceTool Is Nothing Then
                Return
            End If

            ' If not cloning the object, initialize all the properties
            If Not cloneNewInstance Then

                ' Copy the Properties of the appearance holder object.
                Me.ExtraSharedProps.autoCompleteField = comboSourceTool.ExtraSharedProps.AutoComplete
                Me.ExtraSharedProps.dropDownStyleField = comboSourceTool.ExtraSharedProps.DropDownStyle
                Me.ExtraSharedProps.toolValue = comboSourceTool.ExtraSharedProps.toolValue

                Me.ExtraSharedProps.ValueList.Appearance = CType(comboSourceTool.ValueList.Appearance.Clone(), AppearanceBase)
                Me.ExtraSharedProps.ValueList.DisplayStyle = comboSourceTool.ValueList.DisplayStyle
                Me.ExtraSharedProps.ValueList.DrawMode = comboSourceTool.ValueList.DrawMode
                Me.ExtraSharedProps.ValueList.DropDownListAlignment = comboSourceTool.ValueList.DropDownListAlignment
                Me.ExtraSharedProps.ValueList.DropDownListWidth = comboSourceTool.ValueList.DropDownListWidth
                Me.ExtraSharedProps.ValueList.MaxDropDownItems = comboSourceTool.ValueList.MaxDropDownItems
                Me.ExtraSharedProps.ValueList.SortStyle = comboSourceTool.ValueList.SortStyle

                If Me.CloneValueListItems Then
                    For Each item As ValueListItem In DirectCast(sourceTool, ComboBoxTool).ExtraSharedProps.ValueList.ValueListItems
                        Dim clonable As ICloneable = TryCast(item.DataValue, ICloneable)

                        If clonable IsNot Nothing Then
                            Me.ExtraSharedProps.ValueList.ValueListItems.Add(clonable.Clone(), item.DisplayText)
                        Else
                            Me.ExtraSharedProps.ValueList.ValueListItems.Add(item.DataValue, item.DisplayText)
                        End If
                    Next item
                End If

            End If

		End Sub

#End Region ' InitializeFrom

#Region "MinimumSize"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Overrides ReadOnly Property MinimumSize() As Size
			Get
                Dim minSize As Size = MyBase.MinimumSize

				If Not Me.IsVertical Then
					minSize.Width += ComboBoxTool.DROPDOWN_ARROW_WIDTH
				End If

				Return minSize
			End Get
		End Property

#End Region ' MinimumSize

#Region "OnSubObjectPropChanged"

		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
			If propChange.Source Is Me Then

				If TypeOf (propChange.PropId) Is PropertyIds Then
					Select Case DirectCast(propChange.PropId, PropertyIds)
						Case PropertyIds.Text
							' If the user is in edit mode, pass the edit string (or the matching
							' value list value) on to the editor.
							If Me.IsInEditMode Then
								Dim editString As String = Me.Text
								If Me.ValueList IsNot Nothing Then
									Dim valueList As IValueList = Me.ValueList
									Dim editIndex As Integer = Me.ValueList.SelectedIndex
									Dim returnVal As Object = valueList.GetValue(editString, editIndex)

									If returnVal Is Nothing Then
										If Me.DropDownStyle = Infragistics.Win.DropDownStyle.Default Then
											Me.Editor.Value = editString
										End If

									Else
										Me.Editor.Value = returnVal
									End If
								Else
									Me.Editor.Value = editString
								End If

							Else
								Dim editString As String = Me.Text

								If Me.ValueList IsNot Nothing Then
									Dim valueList As IValueList = Me.ValueList
									Dim editIndex As Integer = Me.ValueList.SelectedIndex
									Dim returnVal As Object = valueList.GetValue(editString, editIndex)

									' Set the value directly on the shared props instead of the tool itself. 
									If returnVal IsNot Nothing Then
										If Me.ExtraSharedProps IsNot Nothing Then
											Me.ExtraSharedProps.toolValue = returnVal
										End If
									Else
										If Me.DropDownStyle = Infragistics.Win.DropDownStyle.Default Then
											If Me.ExtraSharedProps IsNot Nothing Then
												Me.ExtraSharedProps.toolValue = editString
											End If
										Else
											If Me.ExtraSharedProps IsNot Nothing Then
												Me.ExtraSharedProps.toolValue = Nothing
											End If
										End If

									End If
								End If

								' Dirty the child elements so the text gets repainted.
								If Me.SharedProps IsNot Nothing Then
									For Each ichoTool As ToolBase In Me.SharedProps.ToolInstances
										Dim ichoElement As UIElement = ichoTool.UIElement
										If ichoElement IsNot Nothing Then
											ichoElement.DirtyChildElements()
										End If
									Next ichoTool
								End If
							End If

							Exit Select

					End Select

				End If

			ElseIf propChange.Source Is Me.ExtraSharedProps.valueListField Then
				Me.NotifyPropChange(PropertyIds.ValueList, propChange)

			Else
				MyBase.OnSubObjectPropChanged(propChange)
			End If

        End Sub


#End Region ' OnSubObjectPropChanged

#End Region ' Methods

#Region "Non-Serialized Properties"

#Region "ExtraSharedPropsCount"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Protected Overrides ReadOnly Property ExtraSharedPropsCount() As Integer
			Get
                Return MyBase.ExtraSharedPropsCount + 1
			End Get
		End Property

#End Region ' ExtraSharedPropsCount

#Region "ExtraSharedProps"
		Private ReadOnly Property ExtraSharedProps() As ComboBoxToolExtraSharedProps
			Get
				If Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount) Is Nothing Then
					Dim cbProps As ComboBoxToolExtraSharedProps

					If Not Me.SharedProps.RootTool Is Nothing Then
						cbProps = New ComboBoxToolExtraSharedProps(TryCast(Me.SharedProps.RootTool, ComboBoxTool))
					Else
                        cbProps = New ComboBoxToolExtraSharedProps(Me)
                    End If

                    Me.SetExtraSharedProps(cbProps, MyBase.ExtraSharedPropsCount)

                End If

                Return DirectCast(Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount), ComboBoxToolExtraSharedProps)

            End Get
        End Property

#End Region ' ExtraSharedProps

#End Region ' Non-Serialized Properties

#Region "ComboBoxToolConverter Class"

		Public Class ComboBoxToolConverter
			Inherits ExpandableObjectConverter

            ''' <exclude/>
            Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
                If destinationType Is GetType(InstanceDescriptor) Then
                    Return True
                End If

                Return MyBase.CanConvertTo(context, destinationType)
            End Function

            ''' <exclude/>
            Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
                If destinationType Is GetType(InstanceDescriptor) Then

                    Dim ci As ConstructorInfo = GetType(ComboBoxTool).GetConstructor(New Type() {GetType(String)})
                    Dim bt As ComboBoxTool = CType(value, ComboBoxTool)

                    Return New InstanceDescriptor(ci, New Object() {bt.Key}, False)
                End If

                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End Function

        End Class

#End Region ' ComboBoxToolConverter Class

#Region "ComboBoxToolExtraSharedProps Class"

        Private Class ComboBoxToolExtraSharedProps
            Inherits Infragistics.Shared.SubObjectBase

            Friend dropDownStyleField As DropDownStyle

            Private owningTool As ComboBoxTool = Nothing

            Friend valueListField As ValueList = Nothing
            Friend toolValue As Object = Nothing
            Friend autoCompleteField As Boolean = False

            Friend Sub New(ByVal owningTool As ComboBoxTool)
                Me.owningTool = owningTool

                Me.dropDownStyleField = owningTool.DefaultDropDownStyle
                Me.autoCompleteField = Me.owningTool.AutoCompleteDefaultValue
            End Sub

#Region "Properties"


#Region "AutoComplete"

            Friend Property AutoComplete() As Boolean
                Get
                    Return autoCompleteField
                End Get
                Set(ByVal Value As Boolean)
                    If Value <> autoCompleteField Then
                        Me.owningTool.VerifyCanBeModified()
                        autoCompleteField = Value
                        Me.owningTool.CallNotifyPropChange(PropertyIds.AutoComplete)
                    End If
                End Set
            End Property

#End Region ' AutoComplete


#Region "DropDownStyle"

            Friend Property DropDownStyle() As DropDownStyle
                Get
                    Return dropDownStyleField
                End Get
                Set(ByVal value As DropDownStyle)
                    If value <> dropDownStyleField Then
                        Me.owningTool.VerifyCanBeModified()

                        If (Not [Enum].IsDefined(GetType(DropDownStyle), value)) Then
                            Throw New InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_2"))
                        End If

                        dropDownStyleField = value
                        Me.owningTool.CallNotifyPropChange(PropertyIds.DropDownStyle)
                    End If
                End Set
            End Property
#End Region ' DropDownStyle


#Region "ValueList"

            Friend Property ValueList() As ValueList
                Get
                    If Me.valueListField Is Nothing Then

                        ' We should only be creating our ValueList object once.
                        Me.valueListField = New ValueList()
                        AddHandler Me.valueListField.SubObjectPropChanged, Me.owningTool.GetSubObjectPropChangeHandler()
                    End If

                    ' retrieve the appearance collection for the value list
                    If Me.valueListField.Appearances Is Nothing AndAlso Not Me.owningTool.ToolbarsManager Is Nothing Then
                        Me.valueListField.InitAppearances(Me.owningTool.ToolbarsManager.Appearances)
                    End If

                    Return Me.valueListField
                End Get
                Set(ByVal Value As ValueList)
                    If Value IsNot Me.valueListField Then
                        Me.owningTool.VerifyCanBeModified()

                        If Me.valueListField IsNot Nothing Then
                            RemoveHandler Me.valueListField.SubObjectPropChanged, Me.owningTool.GetSubObjectPropChangeHandler()
                        End If

                        ' Set the new ValueList object.
                        Me.valueListField = Value

                        If Me.valueListField IsNot Nothing Then
                            AddHandler Me.valueListField.SubObjectPropChanged, Me.owningTool.GetSubObjectPropChangeHandler()
                        End If

                        ' Fire a PropChanged event.
                        Me.owningTool.CallNotifyPropChange(PropertyIds.ValueList)
                    End If
                End Set
            End Property

            Protected Friend Function ShouldSerializeValueList() As Boolean
                Return Me.valueListField IsNot Nothing
            End Function

#End Region ' ValueList

            Friend ReadOnly Property Value() As Object
                Get
                    Return Me.toolValue
                End Get
            End Property

            Friend Sub SetValue(ByVal value As Object, ByVal tool As ComboBoxTool)
                If Not Object.Equals(value, Me.toolValue) Then
                    Me.owningTool.VerifyCanBeModified()
                    Me.toolValue = value

                    If Me.owningTool.ToolbarsManager IsNot Nothing Then
                        Me.owningTool.ToolbarsManager.FireEvent(ToolbarEventIds.ToolValueChanged, New ToolEventArgs(tool))
                    End If
                End If
            End Sub

            Friend Function ShouldSerializeValue() As Boolean
                Return Me.toolValue IsNot Nothing AndAlso Me.toolValue.GetType().IsSerializable
            End Function

#End Region ' Properties

        End Class

#End Region ' ComboBoxToolExtraSharedProps Class

    End Class ' ComboBoxTool Class

#End Region ' ComboBoxTool Class

End Namespace ' Infragistics.Win.UltraWinToolbars
