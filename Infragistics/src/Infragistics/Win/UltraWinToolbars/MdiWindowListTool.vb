#Region " Imports"
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Runtime.Serialization
Imports System.ComponentModel.Design.Serialization
Imports Infragistics.Shared
#End Region ' Imports

Namespace Infragistics.Win.UltraWinToolbars

#Region " MdiWindowListTool Class "

	''' <summary>
	''' A ListTool that provides a customized result for Mdi windows.
	''' </summary>
	''' <remarks>
	''' <p class="body">The <b>MdiWindowListTool</b> derives from ListTool and offers a WindowList experience that mimics Microsoft Word.</p>
	''' </remarks>
	<Serializable()> _
	<TypeConverter(GetType(MdiWindowListTool.MdiWindowListToolConverter))> _
	Public Class MdiWindowListTool
		Inherits Infragistics.Win.UltraWinToolbars.ListTool
		Implements ISerializable

		#Region "Type Converter"

		''' <summary>
		''' Designer code recreates the tool through the single String constructor, passing only
		''' Key. Every other setting has to be restored through properties.
		''' </summary>
		Public Class MdiWindowListToolConverter
			Inherits ExpandableObjectConverter

			Public Overloads Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
				If destinationType Is GetType(InstanceDescriptor) Then
					Return True
				End If

				Return MyBase.CanConvertTo(context, destinationType)
			End Function

			Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
				If destinationType Is GetType(InstanceDescriptor) Then
					Dim ctor As System.Reflection.ConstructorInfo = GetType(MdiWindowListTool).GetConstructor(New Type() {GetType(String)})
					Dim tool As MdiWindowListTool = CType(value, MdiWindowListTool)
					Return New InstanceDescriptor(ctor, New Object() {tool.Key})
				End If

				Return MyBase.ConvertTo(context, culture, value, destinationType)
			End Function

		End Class

		#End Region ' Type Converter

		''' <summary>
		''' Holds the six display settings in one shared-props slot. VerifyCanBeModified and
		''' CallNotifyPropChange are called on owningTool, which is the root tool when
		''' ExtraSharedProps finds one.
		''' </summary>
		Private Class MdiWindowListToolExtraSharedProps
			Inherits SubObjectBase

			Private owningTool As MdiWindowListTool = Nothing

			''' <summary>
			''' DisplayOnMenuAndDialog is the default. Every ShouldSerialize and Reset method
			''' compares against the same value, so changing it here alone would make defaults get
			''' written and non-defaults get dropped.
			''' </summary>
			Friend _displayArrangeIconsCommand As MdiWindowListCommandDisplayStyle = MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog
			Friend _displayCascadeCommand As MdiWindowListCommandDisplayStyle = MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog
			Friend _displayCloseWindowsCommand As MdiWindowListCommandDisplayStyle = MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog
			Friend _displayTileHorizontalCommand As MdiWindowListCommandDisplayStyle = MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog
			Friend _displayTileVerticalCommand As MdiWindowListCommandDisplayStyle = MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog
			Friend _displayMinimizeCommand As MdiWindowListCommandDisplayStyle = MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog

			Friend Sub New(owningTool As MdiWindowListTool)
				Me.owningTool = owningTool
			End Sub

			Friend Property DisplayArrangeIconsCommand() As MdiWindowListCommandDisplayStyle
				Get
					Return Me._displayArrangeIconsCommand
				End Get
				Set(value As MdiWindowListCommandDisplayStyle)
					' A set to the current value returns early, with no modify check, no
					' validation and no notification. VerifyCanBeModified runs before the enum
					' check. The field is written before the notification, so listeners see the
					' new value.
					If value <> Me._displayArrangeIconsCommand Then
						Me.owningTool.VerifyCanBeModified()

						If Not [Enum].IsDefined(GetType(MdiWindowListCommandDisplayStyle), value) Then
							Throw New InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_22"))
						End If

						Me._displayArrangeIconsCommand = value
						Me.owningTool.CallNotifyPropChange(PropertyIds.DisplayArrangeIconsCommand)
					End If
				End Set
			End Property

			Friend Property DisplayCascadeCommand() As MdiWindowListCommandDisplayStyle
				Get
					Return Me._displayCascadeCommand
				End Get
				Set(value As MdiWindowListCommandDisplayStyle)
					If value <> Me._displayCascadeCommand Then
						Me.owningTool.VerifyCanBeModified()

						If Not [Enum].IsDefined(GetType(MdiWindowListCommandDisplayStyle), value) Then
							Throw New InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_23"))
						End If

						Me._displayCascadeCommand = value
						Me.owningTool.CallNotifyPropChange(PropertyIds.DisplayCascadeCommand)
					End If
				End Set
			End Property

			Friend Property DisplayCloseWindowsCommand() As MdiWindowListCommandDisplayStyle
				Get
					Return Me._displayCloseWindowsCommand
				End Get
				Set(value As MdiWindowListCommandDisplayStyle)
					If value <> Me._displayCloseWindowsCommand Then
						Me.owningTool.VerifyCanBeModified()

						If Not [Enum].IsDefined(GetType(MdiWindowListCommandDisplayStyle), value) Then
							Throw New InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_24"))
						End If

						Me._displayCloseWindowsCommand = value
						Me.owningTool.CallNotifyPropChange(PropertyIds.DisplayCloseWindowsCommand)
					End If
				End Set
			End Property

			Friend Property DisplayTileHorizontalCommand() As MdiWindowListCommandDisplayStyle
				Get
					Return Me._displayTileHorizontalCommand
				End Get
				Set(value As MdiWindowListCommandDisplayStyle)
					If value <> Me._displayTileHorizontalCommand Then
						Me.owningTool.VerifyCanBeModified()

						If Not [Enum].IsDefined(GetType(MdiWindowListCommandDisplayStyle), value) Then
							Throw New InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_25"))
						End If

						Me._displayTileHorizontalCommand = value
						Me.owningTool.CallNotifyPropChange(PropertyIds.DisplayTileHorizontalCommand)
					End If
				End Set
			End Property

			Friend Property DisplayTileVerticalCommand() As MdiWindowListCommandDisplayStyle
				Get
					Return Me._displayTileVerticalCommand
				End Get
				Set(value As MdiWindowListCommandDisplayStyle)
					If value <> Me._displayTileVerticalCommand Then
						Me.owningTool.VerifyCanBeModified()

						If Not [Enum].IsDefined(GetType(MdiWindowListCommandDisplayStyle), value) Then
							Throw New InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_26"))
						End If

						Me._displayTileVerticalCommand = value
						Me.owningTool.CallNotifyPropChange(PropertyIds.DisplayTileVerticalCommand)
					End If
				End Set
			End Property

			Friend Property DisplayMinimizeCommand() As MdiWindowListCommandDisplayStyle
				Get
					Return Me._displayMinimizeCommand
				End Get
				Set(value As MdiWindowListCommandDisplayStyle)
					If value <> Me._displayMinimizeCommand Then
						Me.owningTool.VerifyCanBeModified()

						If Not [Enum].IsDefined(GetType(MdiWindowListCommandDisplayStyle), value) Then
							Throw New InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_27"))
						End If

						Me._displayMinimizeCommand = value
						Me.owningTool.CallNotifyPropChange(PropertyIds.DisplayMinimizeCommand)
					End If
				End Set
			End Property
		End Class

		Private _mdiContainerForm As System.Windows.Forms.Form = Nothing
		Private mdiContainerFormChecked As Boolean = False
		''' <summary>
		''' Values read during deserialization wait here until Initialize copies them into the
		''' shared-props slot and releases this object.
		''' </summary>
		Private _serializedProps As MdiWindowListToolExtraSharedProps = Nothing

		#Region "Constructors/Initializer"

		''' <summary>
		''' Constructor (overloaded)
		''' </summary>
		Public Sub New(ByVal key As String)
			' Initialize base key
			MyBase.New(key)
		End Sub

		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)

			' Get the serialized property values back from the serialization stream;
			' these will be stored in our serializedProps member variable, so later
			' when we are initialized, so the ExtraSharedProps get their proper values.
			Dim entry As SerializationEntry
			' Every entry is walked by name. Names that are absent keep the field defaults, and
			' unknown names are ignored. The current field value is passed as the fallback for
			' each property.
			Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()
			While enumerator.MoveNext()
				entry = enumerator.Current

				Select Case entry.Name
					Case "DisplayArrangeIconsCommand"
						' These Friend fields are written directly, so the setter's modify check,
						' enum validation and notification do not apply.
						Me.SerializedProps._displayArrangeIconsCommand = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(MdiWindowListCommandDisplayStyle), Me.SerializedProps._displayArrangeIconsCommand), MdiWindowListCommandDisplayStyle)

					Case "DisplayCascadeCommand"
						Me.SerializedProps._displayCascadeCommand = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(MdiWindowListCommandDisplayStyle), Me.SerializedProps._displayCascadeCommand), MdiWindowListCommandDisplayStyle)

					Case "DisplayCloseWindowsCommand"
						Me.SerializedProps._displayCloseWindowsCommand = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(MdiWindowListCommandDisplayStyle), Me.SerializedProps._displayCloseWindowsCommand), MdiWindowListCommandDisplayStyle)

					Case "DisplayMinimizeCommand"
						Me.SerializedProps._displayMinimizeCommand = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(MdiWindowListCommandDisplayStyle), Me.SerializedProps._displayMinimizeCommand), MdiWindowListCommandDisplayStyle)

					Case "DisplayTileHorizontalCommand"
						Me.SerializedProps._displayTileHorizontalCommand = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(MdiWindowListCommandDisplayStyle), Me.SerializedProps._displayTileHorizontalCommand), MdiWindowListCommandDisplayStyle)

					Case "DisplayTileVerticalCommand"
						Me.SerializedProps._displayTileVerticalCommand = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(MdiWindowListCommandDisplayStyle), Me.SerializedProps._displayTileVerticalCommand), MdiWindowListCommandDisplayStyle)
				End Select
			End While
		End Sub

		#End Region ' Constructors/Initializer

		#Region "ISerializable Members"

		''' <summary>
		''' The explicit interface implementation forwards to the overridable GetObjectData, so
		''' overrides in derived classes are honored.
		''' </summary>
		Private Sub ISerializableGetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
			Me.GetObjectData(info, context)
		End Sub

		#End Region ' ISerializable Members

		#Region "Properties"

		''' <summary>
		''' Specifies where the ArrangeIcons command will be displayed.
		''' </summary>
		''' <value>
		''' <p class="body">Setting ArrangeIconsCommandDisplayStyle can cause the layout of the Tool to change because adding or removing commands from the list of WindowsCommands will end up changing the number of items displayed in this ListTool.</p>
		''' <p class="body">The default value is DisplayOnMenuAndDialog.</p>
		''' </value>
		''' <remarks>
		''' <p class="body">This is a property for <see cref="MdiWindowListTool"/> instances and a SharedProp for <see cref="UltraToolbar"/> instances. This means that this property will only have an effect if it is set on a top level tool. If this property is set on a ListTool that has a parent instance then the value of the parent instance of this property will be returned and any attempts to set this property will result in exceptions. For property sharing and control over how top level and instance properties are shared see UltraToolbarsManager.<see cref="UltraToolbarsManager.SharedPropsCopyDirection"/> and UltraToolbarsManager.<see cref="UltraToolbarsManager.SharedPropsSharingEnabled"/>.</p>
		''' </remarks>
		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiWindowListTool_P_DisplayArrangeIconsCommand")> _
		Public Property DisplayArrangeIconsCommand() As MdiWindowListCommandDisplayStyle
			Get
				Return Me.ExtraSharedProps.DisplayArrangeIconsCommand
			End Get
			Set(Value As MdiWindowListCommandDisplayStyle)
				Me.ExtraSharedProps.DisplayArrangeIconsCommand = Value
			End Set
		End Property

		''' <summary>
		''' Returns/sets a value that indicates whether the DisplayArrangeIconsCommand Appearance should be serialized 
		''' </summary>
		Protected Function ShouldSerializeDisplayArrangeIconsCommand() As Boolean
			' Only the root tool persists these settings, and only when they differ from the
			' default. Instances read the root's shared values.
			Return Me.IsRootTool AndAlso _
				Me.DisplayArrangeIconsCommand <> MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog
		End Function

		''' <summary>
		''' Resets DisplayArrangeIconsCommand to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetDisplayArrangeIconsCommand()
			Me.DisplayArrangeIconsCommand = MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog
		End Sub


		''' <summary>
		''' Specifies where the Cascade command will be displayed.
		''' </summary>
		''' <value>
		''' <p class="body">Setting DisplayCascadeCommand can cause the layout of the Tool to change because adding or removing commands from the list of WindowsCommands will end up changing the number of items displayed in this ListTool.</p>
		''' <p class="body">The default value is DisplayOnMenuAndDialog.</p>
		''' </value>
		''' <remarks>
		''' <p class="body">This is a property for <see cref="MdiWindowListTool"/> instances and a SharedProp for <see cref="UltraToolbar"/> instances. This means that this property will only have an effect if it is set on a top level tool. If this property is set on a ListTool that has a parent instance then the value of the parent instance of this property will be returned and any attempts to set this property will result in exceptions. For property sharing and control over how top level and instance properties are shared see UltraToolbarsManager.<see cref="UltraToolbarsManager.SharedPropsCopyDirection"/> and UltraToolbarsManager.<see cref="UltraToolbarsManager.SharedPropsSharingEnabled"/>.</p>
		''' </remarks>
		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiWindowListTool_P_DisplayCascadeCommand")> _
		Public Property DisplayCascadeCommand() As MdiWindowListCommandDisplayStyle
			Get
				Return Me.ExtraSharedProps.DisplayCascadeCommand
			End Get
			Set(Value As MdiWindowListCommandDisplayStyle)
				Me.ExtraSharedProps.DisplayCascadeCommand = Value
			End Set
		End Property

		''' <summary>
		''' Returns/sets a value that indicates whether the DisplayCascadeCommand Appearance should be serialized 
		''' </summary>
		Protected Function ShouldSerializeDisplayCascadeCommand() As Boolean
			Return Me.IsRootTool AndAlso _
				Me.DisplayCascadeCommand <> MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog
		End Function

		''' <summary>
		''' Resets DisplayCascadeCommand to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetDisplayCascadeCommand()
			Me.DisplayCascadeCommand = MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog
		End Sub

		''' <summary>
		''' Specifies where the CloseWindows command will be displayed.
		''' </summary>
		''' <value>
		''' <p class="body">Setting DisplayCloseWindowsCommand can cause the layout of the Tool to change because adding or removing commands from the list of WindowsCommands will end up changing the number of items displayed in this ListTool.</p>
		''' <p class="body">The default value is DisplayOnMenuAndDialog.</p>
		''' </value>
		''' <remarks>
		''' <p class="body">This is a property for <see cref="MdiWindowListTool"/> instances and a SharedProp for <see cref="UltraToolbar"/> instances. This means that this property will only have an effect if it is set on a top level tool. If this property is set on a ListTool that has a parent instance then the value of the parent instance of this property will be returned and any attempts to set this property will result in exceptions. For property sharing and control over how top level and instance properties are shared see UltraToolbarsManager.<see cref="UltraToolbarsManager.SharedPropsCopyDirection"/> and UltraToolbarsManager.<see cref="UltraToolbarsManager.SharedPropsSharingEnabled"/>.</p>
		''' </remarks>
		<LocalizedDescription("LD_MdiWindowListTool_P_DisplayCloseWindowsCommand"), LocalizedCategory("LC_Appearance")> _
		Public Property DisplayCloseWindowsCommand() As MdiWindowListCommandDisplayStyle
			Get
				Return Me.ExtraSharedProps.DisplayCloseWindowsCommand
			End Get
			Set(Value As MdiWindowListCommandDisplayStyle)
				Me.ExtraSharedProps.DisplayCloseWindowsCommand = Value
			End Set
		End Property

		''' <summary>
		''' Returns/sets a value that indicates whether the DisplayCloseWindowsCommand Appearance should be serialized 
		''' </summary>
		Protected Function ShouldSerializeDisplayCloseWindowsCommand() As Boolean
			Return Me.IsRootTool AndAlso
				Me.DisplayCloseWindowsCommand <> MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog
		End Function

		''' <summary>
		''' Resets DisplayCloseWindowsCommand to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetDisplayCloseWindowsCommand()
			Me.DisplayCloseWindowsCommand = MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog
		End Sub

		''' <summary>
		''' Specifies where the Minimize command will be displayed.
		''' </summary>
		''' <value>
		''' <p class="body">Setting DisplayMinimizeCommand can cause the layout of the Tool to change because adding or removing commands from the list of WindowsCommands will end up changing the number of items displayed in this ListTool.</p>
		''' <p class="body">The default value is DisplayOnMenuAndDialog.</p>
		''' </value>
		''' <remarks>
		''' <p class="body">This is a property for <see cref="MdiWindowListTool"/> instances and a SharedProp for <see cref="UltraToolbar"/> instances. This means that this property will only have an effect if it is set on a top level tool. If this property is set on a ListTool that has a parent instance then the value of the parent instance of this property will be returned and any attempts to set this property will result in exceptions. For property sharing and control over how top level and instance properties are shared see UltraToolbarsManager.<see cref="UltraToolbarsManager.SharedPropsCopyDirection"/> and UltraToolbarsManager.<see cref="UltraToolbarsManager.SharedPropsSharingEnabled"/>.</p>
		''' </remarks>
		<LocalizedDescription("LD_MdiWindowListTool_P_DisplayMinimizeCommand"), LocalizedCategory("LC_Appearance")> _
		Public Property DisplayMinimizeCommand() As MdiWindowListCommandDisplayStyle
			Get
				Return Me.ExtraSharedProps.DisplayMinimizeCommand
			End Get
			Set(Value As MdiWindowListCommandDisplayStyle)
				Me.ExtraSharedProps.DisplayMinimizeCommand = Value
			End Set
		End Property

		''' <summary>
		''' Returns/sets a value that indicates whether the DisplayMinimizeCommand Appearance should be serialized 
		''' </summary>
		Protected Function ShouldSerializeDisplayMinimizeCommand() As Boolean
			Return Me.IsRootTool AndAlso
				Me.DisplayMinimizeCommand <> MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog
		End Function

		''' <summary>
		''' Resets DisplayMinimizeCommand to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetDisplayMinimizeCommand()
			Me.DisplayMinimizeCommand = MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog
		End Sub

		''' <summary>
		''' Specifies where the TileHorizontal command will be displayed.
		''' </summary>
		''' <value>
		''' <p class="body">Setting DisplayTileHorizontalCommand can cause the layout of the Tool to change because adding or removing commands from the list of WindowsCommands will end up changing the number of items displayed in this ListTool.</p>
		''' <p class="body">The default value is DisplayOnMenuAndDialog.</p>
		''' </value>
		''' <remarks>
		''' <p class="body">This is a property for <see cref="MdiWindowListTool"/> instances and a SharedProp for <see cref="UltraToolbar"/> instances. This means that this property will only have an effect if it is set on a top level tool. If this property is set on a ListTool that has a parent instance then the value of the parent instance of this property will be returned and any attempts to set this property will result in exceptions. For property sharing and control over how top level and instance properties are shared see UltraToolbarsManager.<see cref="UltraToolbarsManager.SharedPropsCopyDirection"/> and UltraToolbarsManager.<see cref="UltraToolbarsManager.SharedPropsSharingEnabled"/>.</p>
		''' </remarks>
		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiWindowListTool_P_DisplayTileHorizontalCommand")> _
		Public Property DisplayTileHorizontalCommand() As MdiWindowListCommandDisplayStyle
			Get
				Return Me.ExtraSharedProps.DisplayTileHorizontalCommand
			End Get
			Set(Value As MdiWindowListCommandDisplayStyle)
				Me.ExtraSharedProps.DisplayTileHorizontalCommand = Value
			End Set
		End Property

		''' <summary>
		''' Returns/sets a value that indicates whether the DisplayTileHorizontalCommand Appearance should be serialized 
		''' </summary>
		Protected Function ShouldSerializeDisplayTileHorizontalCommand() As Boolean
			Return Me.IsRootTool AndAlso
				Me.DisplayTileHorizontalCommand <> MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog
		End Function

		''' <summary>
		''' Resets DisplayTileHorizontalCommand to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetDisplayTileHorizontalCommand()
			Me.DisplayTileHorizontalCommand = MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog
		End Sub

		''' <summary>
		''' Specifies where the TileVertical command will be displayed.
		''' </summary>
		''' <value>
		''' <p class="body">Setting DisplayTileVerticalCommand can cause the layout of the Tool to change because adding or removing commands from the list of WindowsCommands will end up changing the number of items displayed in this ListTool.</p>
		''' <p class="body">The default value is DisplayOnMenuAndDialog.</p>
		''' </value>
		''' <remarks>
		''' <p class="body">This is a property for <see cref="MdiWindowListTool"/> instances and a SharedProp for <see cref="UltraToolbar"/> instances. This means that this property will only have an effect if it is set on a top level tool. If this property is set on a ListTool that has a parent instance then the value of the parent instance of this property will be returned and any attempts to set this property will result in exceptions. For property sharing and control over how top level and instance properties are shared see UltraToolbarsManager.<see cref="UltraToolbarsManager.SharedPropsCopyDirection"/> and UltraToolbarsManager.<see cref="UltraToolbarsManager.SharedPropsSharingEnabled"/>.</p>
		''' </remarks>
		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiWindowListTool_P_DisplayTileVerticalCommand")> _
		Public Property DisplayTileVerticalCommand() As MdiWindowListCommandDisplayStyle
			Get
				Return Me.ExtraSharedProps.DisplayTileVerticalCommand
			End Get
			Set(Value As MdiWindowListCommandDisplayStyle)
				Me.ExtraSharedProps.DisplayTileVerticalCommand = Value
			End Set
		End Property

		''' <summary>
		''' Returns/sets a value that indicates whether the DisplayTileVerticalCommand Appearance should be serialized 
		''' </summary>
		Protected Function ShouldSerializeDisplayTileVerticalCommand() As Boolean
			Return Me.IsRootTool AndAlso
				Me.DisplayTileVerticalCommand <> MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog
		End Function

		''' <summary>
		''' Resets DisplayTileVerticalCommand to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetDisplayTileVerticalCommand()
			Me.DisplayTileVerticalCommand = MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog
		End Sub


		''' <summary>
		''' Returns the parent Mdi Container form or null (Nothing in VB.Net) no such form exists. (Read Only)
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property MdiContainerForm() As System.Windows.Forms.Form
			Get
				' we just check and set this once since once the tool is associated
				' with a form it won't change (unless the whole tool is re-associated
				' with another form in which case another instance would be getting used
				' for the other form -> the design-time serialization code handles this)
				If Me.mdiContainerFormChecked = False Then
					Dim hostForm As System.Windows.Forms.Form = Me.ToolbarsManager.FindForm()

					If Not (hostForm Is Nothing) Then
						' The host form is either the MDI container itself or an MDI child. For a
						' child, its MdiParent is used.
						If hostForm.IsMdiContainer Then
							Me._mdiContainerForm = hostForm
						Else
							Try
								' Any exception while reading MdiParent, including a permission
								' failure, is swallowed and leaves the container as Nothing.
								Dim uiPermission As New Security.Permissions.UIPermission(Security.Permissions.UIPermissionWindow.SafeTopLevelWindows)
								uiPermission.Assert()

								Me._mdiContainerForm = hostForm.MdiParent
							Catch
							End Try
						End If
					End If

					' The lookup runs once. The result is cached even when it is Nothing.
					Me.mdiContainerFormChecked = True
				End If

				Return Me._mdiContainerForm
			End Get
		End Property

		''' <summary>
		''' Returns or sets the index of the selected item in the list.
		''' </summary>
		''' <value>
		''' This property is used to set the index of the selected item in the dropdown list of a ListTool.
		''' </value>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public Overrides Property SelectedItemIndex() As Integer
			Get
				' The getter never reads the stored base index. It finds the item whose Value is
				' the same Form reference as the active MDI child, so a value given to the setter
				' is read back only if it points at that child. It returns -1 when no listed item
				' holds the active child.
				For Each listToolItem As ListToolItem In Me.ListToolItems
					If listToolItem.Value Is MdiContainerForm.ActiveMdiChild Then
						' Return the item index.
						Return listToolItem.Index
					End If
				Next

				Return -1
			End Get
			Set(Value As Integer)
				MyBase.SelectedItemIndex = Value
			End Set
		End Property

		''' <summary>
		''' Determines if the items in the list can be modified
		''' </summary>
		Protected Friend Overrides ReadOnly Property IsListItemsCollectionReadOnly() As Boolean
			Get
				' Items come only from RefreshWindowList, so the list cannot be edited from
				' outside.
				Return True
			End Get
		End Property

		Private ReadOnly Property SerializedProps As MdiWindowListToolExtraSharedProps
			Get
				' Created lazily with this tool as owner, independent of any shared props.
				If _serializedProps Is Nothing Then _
					_serializedProps = New MdiWindowListToolExtraSharedProps(Me)

				Return _serializedProps
			End Get
		End Property

		#End Region ' Properties

		#Region "Methods"

		''' <summary>
		''' If the MdiWindowListTool belongs to an Mdi parent, calling this method from your application code is the same as a user clicking Arrange Icons command on a window list control.
		''' </summary>
		''' <remarks>
		''' <p class="body">Enabled property of ArrangeIcons button is set to true when Mdi child windows are minimized and maximized/restored.</p>
		''' </remarks>
		Public Sub ArrangeIcons()
			' This and the other layout commands do nothing when the tool is not hosted in or
			' under an MDI container.
			If Not (Me.MdiContainerForm Is Nothing) Then
				Me.MdiContainerForm.LayoutMdi(MdiLayout.ArrangeIcons)
			End If
		End Sub

		''' <summary>
		''' If the MdiWindowListTool belongs to an Mdi parent, calling this method from your application code is the same as a user clicking Cascade command on a window list control.
		''' </summary>
		Public Sub CascadeWindows()
			If Not (Me.MdiContainerForm Is Nothing) Then
				Me.MdiContainerForm.LayoutMdi(MdiLayout.Cascade)
			End If
		End Sub

		''' <summary>
		''' If the MdiWindowListTool belongs to an Mdi parent, calling this method from your application code is the same as a user clicking Close on window list control.
		''' </summary>
		Public Sub CloseAllWindows()
			If Not (Me.MdiContainerForm Is Nothing) Then
				' The loop walks the array taken before any window is closed, so closing children
				' does not disturb the iteration.
				Dim mdiChildren() As Form = Me.MdiContainerForm.MdiChildren
				Dim child As Form

				For Each child In mdiChildren
					' Hidden children are left alone, matching RefreshWindowList, which lists only
					' visible children.
					If child.Visible Then
						child.Close()
					End If
				Next child

				' The list is emptied here without being rebuilt. RefreshWindowList fills it
				' again.
				Me.ListToolItems.ClearHelper(False)
			End If
		End Sub

		''' <summary>
		''' If the MdiWindowListTool belongs to an Mdi parent, calling this method from your application code is the same as a user clicking Minimize command on a window list control.
		''' </summary>
		''' <remarks>
		''' <p class="body">When all the visible Mdi child windows are minimized, the List Tool items are enabled.</p>
		''' </remarks>
		Public Sub MinimizeAllWindows()
			If Not (Me.MdiContainerForm Is Nothing) Then
				Dim mdiChildren() As Form = Me.MdiContainerForm.MdiChildren
				Dim child As Form

				For Each child In mdiChildren
					If child.Visible Then
						child.WindowState = FormWindowState.Minimized
					End If
				Next child
			End If
		End Sub

		''' <summary>
		''' If the MdiWindowListTool belongs to an Mdi parent, upon calling this method from your application code, items displayed on the window list control are refreshed.
		''' </summary>
		Public Sub RefreshWindowList()
			' The list is cleared first, so it ends up empty when there is no MDI container.
			Me.ListToolItems.ClearHelper(False)

			If Not (Me.MdiContainerForm Is Nothing) Then
				Dim mdiChildren() As Form = Me.MdiContainerForm.MdiChildren
				Dim i As Integer
				Dim child As Form

				' Numbers come from i, the position in MdiChildren, which also counts hidden
				' children, so numbers can skip. With children A (visible), B (hidden) and C
				' (visible), the list shows "&1 A" and "&3 C".
				For i = 0 To mdiChildren.Length - 1
					child = mdiChildren(i)

					If child.Visible Then
						Dim item As New ListToolItem

						' Only the first nine entries get a digit mnemonic (&1 to &9). The tenth
						' underlines its final zero as "1&0". From the eleventh on there is no
						' mnemonic, so i = 10 gives "11 Title".
						If i < 9 Then
							item.Text = String.Format("&{0} {1}", i + 1, child.Text)
						ElseIf i = 9 Then
							item.Text = String.Format("1&0 {0}", child.Text)
						Else
							item.Text = String.Format("{0} {1}", i + 1, child.Text)
						End If

						item.Value = child

						If Me.MdiContainerForm.ActiveMdiChild Is child Then
							' The selection is taken from the index Add returns for the active
							' child's item.
							Me.SelectedItemIndex = Me.ListToolItems.Add(item)
						Else
							Me.ListToolItems.Add(item)
						End If

					End If
				Next i
			End If
		End Sub

		''' <summary>
		''' If the MdiWindowListTool belongs to an Mdi parent, by calling this method from your application, Selected Mdi child form is arranged horizontally.
		''' </summary>
		Public Sub TileWindowsHorizontally()
			If Not (Me.MdiContainerForm Is Nothing) Then
				Me.MdiContainerForm.LayoutMdi(MdiLayout.TileHorizontal)
			End If
		End Sub

		''' <summary>
		''' If the MdiWindowListTool belongs to an Mdi parent, by calling this method from your application, Selected Mdi child form is arranged vertically.
		''' </summary>
		Public Sub TileWindowsVertically()
			If Not (Me.MdiContainerForm Is Nothing) Then
				Me.MdiContainerForm.LayoutMdi(MdiLayout.TileVertical)
			End If
		End Sub

		#End Region ' Methods

		#Region "Base Overrides"

		#Region "Protected/Public Members"

		Protected Friend Overrides Function Clone(ByVal cloneNewInstance As Boolean) As ToolBase
			' The clone is created from the same Key. InitializeFrom then copies the state.
			Dim newTool As New MdiWindowListTool(Me.Key)
			newTool.InitializeFrom(Me, cloneNewInstance)
			Return newTool
		End Function

		''' <summary>
		''' Indicates the default text to show for the menu item that can be used to display additional items.
		''' </summary>
		Protected Friend Overrides ReadOnly Property DefaultMoreItemsText() As String
			Get
				Return SR.GetString("MoreWindowsPrompt")
			End Get
		End Property

		Friend Overrides Sub DoDefaultActionForItem(ByVal itemIndex As Integer)

			' Do default action for the item.
			'
			MyBase.DoDefaultActionForItem(itemIndex)

			' Runs after the base action. Indexes out of range and items whose Value is not a Form
			' are ignored.
			If (itemIndex > -1 AndAlso itemIndex < Me.ListToolItems.Count) AndAlso
				(TypeOf Me.ListToolItems(itemIndex).Value Is Form) Then

				' Get the selected window from the Value
				Dim selectedWindow As Form = CType(Me.ListToolItems(itemIndex).Value, Form)

				' If the window is minimized then restore it to the "normal" state,
				' otherwise activate it
				'
				If selectedWindow.WindowState = FormWindowState.Minimized Then
					selectedWindow.WindowState = FormWindowState.Normal
				Else
					selectedWindow.Activate()
				End If

			End If

		End Sub

		''' <summary>
		''' The base data is written first. Each setting is added only when its ShouldSerialize
		''' method is true. The names must match the Case labels in the deserialization constructor.
		''' </summary>
		Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.GetObjectData(info, context)

			If Me.ShouldSerializeDisplayArrangeIconsCommand Then _
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "DisplayArrangeIconsCommand", Me.DisplayArrangeIconsCommand)

			If Me.ShouldSerializeDisplayCascadeCommand Then _
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "DisplayCascadeCommand", Me.DisplayCascadeCommand)

			If Me.ShouldSerializeDisplayCloseWindowsCommand Then _
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "DisplayCloseWindowsCommand", Me.DisplayCloseWindowsCommand)

			If Me.ShouldSerializeDisplayMinimizeCommand Then _
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "DisplayMinimizeCommand", Me.DisplayMinimizeCommand)

			If Me.ShouldSerializeDisplayTileHorizontalCommand Then _
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "DisplayTileHorizontalCommand", Me.DisplayTileHorizontalCommand)

			If Me.ShouldSerializeDisplayTileVerticalCommand Then _
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "DisplayTileVerticalCommand", Me.DisplayTileVerticalCommand)
		End Sub

		Protected Friend Overrides Sub Initialize(ByVal parentCollection As ToolsCollectionBase)

			' Copying happens after MyBase.Initialize, because ExtraSharedProps relies on
			' SharedProps to find or create its slot.
			MyBase.Initialize(parentCollection)

			' Reinitialize the ExtraSharedProps with the serialized props
			'
			If Me._serializedProps IsNot Nothing Then
				Me.ExtraSharedProps._displayArrangeIconsCommand = Me._serializedProps._displayArrangeIconsCommand
				Me.ExtraSharedProps._displayCascadeCommand = Me._serializedProps._displayCascadeCommand
				Me.ExtraSharedProps._displayCloseWindowsCommand = Me._serializedProps._displayCloseWindowsCommand
				Me.ExtraSharedProps._displayMinimizeCommand = Me._serializedProps._displayMinimizeCommand
				Me.ExtraSharedProps._displayTileHorizontalCommand = Me._serializedProps._displayTileHorizontalCommand
				Me.ExtraSharedProps._displayTileVerticalCommand = Me._serializedProps._displayTileVerticalCommand

				' Cleared after the copy, so the serialized values are applied only once, even if
				' Initialize runs again.
				Me._serializedProps = Nothing
			End If

		End Sub

		Protected Friend Overrides Sub InitializeFrom(ByVal sourceTool As ToolBase, ByVal cloneNewInstance As Boolean)
			MyBase.InitializeFrom(sourceTool, cloneNewInstance)

			Dim sourceListTool As MdiWindowListTool = TryCast(sourceTool, MdiWindowListTool)

			' Settings are copied only when cloneNewInstance is False. The fields are set
			' directly, so no modify check or notification runs.
			If cloneNewInstance = False AndAlso Not (sourceListTool Is Nothing) Then
				' Copy settings if required
				'
				Me.ExtraSharedProps._displayArrangeIconsCommand = sourceListTool.ExtraSharedProps.DisplayArrangeIconsCommand
				Me.ExtraSharedProps._displayCascadeCommand = sourceListTool.ExtraSharedProps.DisplayCascadeCommand
				Me.ExtraSharedProps._displayCloseWindowsCommand = sourceListTool.ExtraSharedProps.DisplayCloseWindowsCommand
				Me.ExtraSharedProps._displayMinimizeCommand = sourceListTool.ExtraSharedProps.DisplayMinimizeCommand
				Me.ExtraSharedProps._displayTileHorizontalCommand = sourceListTool.ExtraSharedProps.DisplayTileHorizontalCommand
				Me.ExtraSharedProps._displayTileVerticalCommand = sourceListTool.ExtraSharedProps.DisplayTileVerticalCommand
			End If
		End Sub

		''' <summary>
		''' Items are never persisted, because they are rebuilt from the live MDI children.
		''' </summary>
		Protected Overrides Function ShouldSerializeListToolItems() As Boolean
			Return False
		End Function

		#End Region ' Protected/Public Members

		#Region "Private/Internal Members"

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Protected Overrides ReadOnly Property ExtraSharedPropsCount() As Integer
			Get
				' Reserves exactly one slot after all the base class slots. ExtraSharedProps
				' depends on this count, and on the base count, to find its index.
				Return MyBase.ExtraSharedPropsCount + 1
			End Get
		End Property

		Private ReadOnly Property ExtraSharedProps As MdiWindowListToolExtraSharedProps
			Get
				' The slot index equals the base class's count, which is the one extra slot
				' reserved by ExtraSharedPropsCount. For example, if the base uses slots 0 and 1,
				' this tool uses slot 2.
				Dim extraPropIndex As Integer = MyBase.ExtraSharedPropsCount

				If Me.GetExtraSharedProps(extraPropIndex) Is Nothing Then
					Dim newProps As MdiWindowListToolExtraSharedProps

					' The slot is created on first access. When a root tool exists it becomes the
					' owner, so modify checks and change notifications go through the root.
					' TryCast yields Nothing as owner if the root is not an MdiWindowListTool.
					If Me.SharedProps.RootTool IsNot Nothing Then
						newProps = New MdiWindowListToolExtraSharedProps(TryCast(Me.SharedProps.RootTool, MdiWindowListTool))
					Else
						newProps = New MdiWindowListToolExtraSharedProps(Me)
					End If

					Me.SetExtraSharedProps(newProps, extraPropIndex)
				End If

				Return CType(Me.GetExtraSharedProps(extraPropIndex), MdiWindowListToolExtraSharedProps)
			End Get
		End Property

		#End Region ' Private Members

		#End Region ' Base Overrides

	End Class ' MdiWindowListTool Class

#End Region ' MdiWindowListTool Class

End Namespace
