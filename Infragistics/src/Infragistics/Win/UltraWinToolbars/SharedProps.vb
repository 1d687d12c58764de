Option Strict On
Option Explicit On
Imports Infragistics.Win.Design
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Shared.Serialization
Imports System.ComponentModel
Imports System.Security
Imports System.Security.Permissions
Imports System.Runtime.Serialization
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinToolbars

#Region "SharedProps Class"

	''' <summary>
	''' Basic class for Tool properties that are not instance specific.
	''' </summary>
	<Serializable(), TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
	Partial Public NotInheritable Class SharedProps
		Inherits ToolPropsBase
		Implements ISerializable
		Implements IToolsCollectionOwner

		''' <summary>
		''' Constructor is internal.
		''' </summary>
		Friend Sub New()
		End Sub

		''' <summary>
		''' Runs only when deserializing. Each field starts at the same default that its
		''' ShouldSerialize check treats as unsaved. Entries missing from the stream therefore leave
		''' that default in place, and the loop below overwrites only the values that were saved.
		''' </summary>
		Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)

			' initialize member vars
			'
			Me._rootTool = Nothing
			Me._toolInstances = Nothing
			Me._category = String.Empty
			Me._customizerDescription = String.Empty
			Me._customizerCaption = String.Empty
			Me._toolTipText = String.Empty
			Me._shortcutString = String.Empty
			Me._mergeOrder = 0
			Me._priority = 0
			Me._allowMultipleInstances = True
			Me.allowMultipleInstancesInitialized = False
			Me._enabled = True
			Me._spring = False
			Me._visible = True
			Me._isShortcutCustomized = False
			Me._showInCustomizer = True
			Me.showInCustomizerInitialized = False
			Me._customizedShortcut = Nothing
			Me._shortcut = Nothing
			Me._mergeType = MenuMergeType.[Default]
			Me.extraSharedProps = Nothing
			Me._events = Nothing
			' -1 is AccessibleRole.Default. ShouldSerializeAccessibleRole and ResetAccessibleRole
			' use the same value, so this role counts as unset and is not written.
			Me._accessibleRole = CType(-1, AccessibleRole)
			Me.shortcutStringValue = Nothing

			' deserialize the values in the appropriate member vars
			'
			For Each entry As SerializationEntry In info
				Select Case entry.Name
					Case "AccessibleDescription"
						Me._accessibleDescription = CStr(Utils.DeserializeProperty(entry, GetType(String), Me._accessibleDescription))
					Case "AccessibleName"
						Me._accessibleName = CStr(Utils.DeserializeProperty(entry, GetType(String), Me._accessibleName))
					Case "AccessibleRole"
						Me._accessibleRole = CType(Utils.DeserializeProperty(entry, GetType(AccessibleRole), Me._accessibleRole), AccessibleRole)
					Case "AllowMultipleInstances"
						Me._allowMultipleInstances = CBool(Utils.DeserializeProperty(entry, GetType(Boolean), Me._allowMultipleInstances))
					Case "Category"
						Me._category = CStr(Utils.DeserializeProperty(entry, GetType(String), Me._category))
					Case "CustomizedShortcut"
						Me._customizedShortcut = CType(Utils.DeserializeProperty(entry, GetType(Shortcut), Me._customizedShortcut), Shortcut)
					Case "CustomizerCaption"
						Me._customizerCaption = CStr(Utils.DeserializeProperty(entry, GetType(String), Me._customizerCaption))
					Case "CustomizerDescription"
						Me._customizerDescription = CStr(Utils.DeserializeProperty(entry, GetType(String), Me._customizerDescription))
					Case "Enabled"
						Me._enabled = CBool(Utils.DeserializeProperty(entry, GetType(Boolean), Me._enabled))
					Case "IsShortcutCustomized"
						Me._isShortcutCustomized = CBool(Utils.DeserializeProperty(entry, GetType(Boolean), Me._isShortcutCustomized))
					Case "MergeOrder"
						Me._mergeOrder = CInt(Utils.DeserializeProperty(entry, GetType(Int32), Me._mergeOrder))
					Case "MergeType"
						Me._mergeType = CType(Utils.DeserializeProperty(entry, GetType(MenuMergeType), Me._mergeType), MenuMergeType)
					Case "Shortcut"
						Me._shortcut = CType(Utils.DeserializeProperty(entry, GetType(Shortcut), Me._shortcut), Shortcut)
					Case "ShowInCustomizer"
						Me._showInCustomizer = CBool(Utils.DeserializeProperty(entry, GetType(Boolean), Me._showInCustomizer))
					Case "Spring"
						Me._spring = CBool(Utils.DeserializeProperty(entry, GetType(Boolean), Me._spring))
					Case "ToolTipText"
						Me._toolTipText = CStr(Utils.DeserializeProperty(entry, GetType(String), Me._toolTipText))
					Case "Visible"
						Me._visible = CBool(Utils.DeserializeProperty(entry, GetType(Boolean), Me._visible))
				End Select
			Next entry

		End Sub

		''' <summary>
		''' Populates a SerializationInfo with the data needed to serialize the target object.
		''' </summary>
		''' <param name="info">The SerializationInfo to populate with data. </param>
		''' <param name="context">The destination (see StreamingContext) for this serialization.</param>
		Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

			' The base data goes into the same info first. The deserializing constructor reads it
			' back through MyBase.New(info, context).
			MyBase.GetObjectData(info, context)

			' serialize any properties which are not considered their default values.
			'
			If Me.ShouldSerializeAccessibleDescription() Then
				Utils.SerializeProperty(info, "AccessibleDescription", Me._accessibleDescription)
			End If
			If Me.ShouldSerializeAccessibleName() Then
				Utils.SerializeProperty(info, "AccessibleName", Me._accessibleName)
			End If
			If Me.ShouldSerializeAccessibleRole() Then
				Utils.SerializeProperty(info, "AccessibleRole", Me._accessibleRole)
			End If
			If Me.ShouldSerializeAllowMultipleInstances() Then
				Utils.SerializeProperty(info, "AllowMultipleInstances", Me._allowMultipleInstances)
			End If
			If Me.ShouldSerializeCategory() Then
				Utils.SerializeProperty(info, "Category", Me._category)
			End If
			If Me.ShouldSerializeCustomizerCaption() Then
				Utils.SerializeProperty(info, "CustomizerCaption", Me._customizerCaption)
			End If
			If Me.ShouldSerializeCustomizerDescription() Then
				Utils.SerializeProperty(info, "CustomizerDescription", Me._customizerDescription)
			End If
			If Me.ShouldSerializeEnabled() Then
				Utils.SerializeProperty(info, "Enabled", Me._enabled)
			End If
			If Me.ShouldSerializeMergeOrder() Then
				Utils.SerializeProperty(info, "MergeOrder", Me._mergeOrder)
			End If
			If Me.ShouldSerializeMergeType() Then
				Utils.SerializeProperty(info, "MergeType", Me._mergeType)
			End If
			If Me.ShouldSerializeShortcut() Then
				Utils.SerializeProperty(info, "Shortcut", Me._shortcut)
			End If
			If Me.ShouldSerializeShowInCustomizer() Then
				Utils.SerializeProperty(info, "ShowInCustomizer", Me._showInCustomizer)
			End If
			If Me.ShouldSerializeSpring() Then
				Utils.SerializeProperty(info, "Spring", Me._spring)
			End If
			If Me.ShouldSerializeToolTipText() Then
				Utils.SerializeProperty(info, "ToolTipText", Me._toolTipText)
			End If
			If Me.ShouldSerializeVisible() Then
				Utils.SerializeProperty(info, "Visible", Me._visible)
			End If

			' These two are written even at their defaults, unlike the values above. A customized
			' shortcut of None, which is 0, therefore survives a save and load together with its
			' flag.
			Utils.SerializeProperty(info, "CustomizedShortcut", Me._customizedShortcut)
			Utils.SerializeProperty(info, "IsShortcutCustomized", Me._isShortcutCustomized)

		End Sub

		' Initialize the rootTool instance variable.
		'
		Protected Friend Overrides Sub Initialize(ByVal tool As ToolBase)
			' The root tool is stored before the base call, so the Tool and ToolbarsManager
			' overrides already resolve through it if the base uses them. Unlike
			' InternalSetRootTool, this applies no root-tool defaults.
			Me._rootTool = tool

			MyBase.Initialize(tool)
		End Sub

#Region "Properties"

#Region "Browsable Properties"

		''' <summary>
		''' Defines the tool's Accessible description, which is similar to 'ToolTipText' in that it can be used to inform the end-user of the purpose/function of the tool.
		''' </summary>
		<LocalizedCategory("LC_Accessibility"), LocalizedDescription("LD_SharedProps_P_AccessibleDescription")> _
		Public Property AccessibleDescription() As String
			Get
				Return Me._accessibleDescription
			End Get
			Set(ByVal Value As String)
				' VB string comparison treats Nothing and "" as equal. Setting Nothing over an
				' empty value is therefore no change: it sends no notification and skips the
				' modify check.
				If (Value <> Me._accessibleDescription) Then
					Me.VerifyCanBeModified()

					Me._accessibleDescription = Value

					Me.NotifyPropChange(PropertyIds.AccessibleDescription)
				End If
			End Set
		End Property

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
		Public Function ShouldSerializeAccessibleDescription() As Boolean
			' Nothing and empty text are both treated as unset and are not saved.
			Return Not Me._accessibleDescription Is Nothing AndAlso Me._accessibleDescription.Length > 0
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetAccessibleDescription()
			Me.AccessibleDescription = Nothing
		End Sub


		''' <summary>
		''' Defines the tool's Accessible name.
		''' </summary>
		<LocalizedCategory("LC_Accessibility"), LocalizedDescription("LD_SharedProps_P_AccessibleName")> _
		Public Property AccessibleName() As String
			Get
				Return Me._accessibleName
			End Get
			Set(ByVal Value As String)
				If (Value <> Me._accessibleName) Then
					Me.VerifyCanBeModified()

					Me._accessibleName = Value

					Me.NotifyPropChange(PropertyIds.AccessibleName)
				End If
			End Set
		End Property

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
		Public Function ShouldSerializeAccessibleName() As Boolean
			Return Not Me._accessibleName Is Nothing AndAlso Me._accessibleName.Length > 0
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetAccessibleName()
			Me.AccessibleName = Nothing
		End Sub


		''' <summary>
		''' Defines the tool's Accessible role.
		''' </summary>
		<LocalizedCategory("LC_Accessibility"), LocalizedDescription("LD_SharedProps_P_AccessibleRole")> _
		Public Property AccessibleRole() As AccessibleRole
			Get
				Return Me._accessibleRole
			End Get
			Set(ByVal Value As AccessibleRole)
				If (Value <> Me._accessibleRole) Then
					Me.VerifyCanBeModified()

					' validate the value
					If Not [Enum].IsDefined(GetType(AccessibleRole), Value) Then
						Throw New InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_122"))
					End If

					Me._accessibleRole = Value

					Me.NotifyPropChange(PropertyIds.AccessibleName)
				End If
			End Set
		End Property

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
		Public Function ShouldSerializeAccessibleRole() As Boolean
			Return Me._accessibleRole <> CType(-1, AccessibleRole)
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetAccessibleRole()
			Me.AccessibleRole = CType(-1, AccessibleRole)
		End Sub


		''' <summary>
		''' Determines whether multiple instances of a tool can be displayed in a toolbar or menu.
		''' </summary>
		<LocalizedDescription("LD_SharedProps_P_AllowMultipleInstances"), LocalizedCategory("LC_Behavior")> _
		Public Property AllowMultipleInstances() As Boolean
			Get
				Return Me._allowMultipleInstances
			End Get
			Set(ByVal Value As Boolean)
				If Value <> Me._allowMultipleInstances Then
					' verify if allowed
					Me.VerifyCanBeModified()

					' cannot change this for TaskPaneTools
					'
					If TypeOf Me.Tool Is TaskPaneTool Then
						Throw New NotSupportedException(SR.GetString("LE_V2_Exception_124"))
					End If

					Me._allowMultipleInstances = Value
					' Once set explicitly, the value is no longer replaced by the root tool's
					' default in InternalSetRootTool.
					Me.allowMultipleInstancesInitialized = True

					' Turning the flag off removes the existing surplus instances right away. One
					' instance stays, and the change is announced only after the removal.
					If Me._allowMultipleInstances = False Then
						Me.RemoveToolInstancesHelper(True)
					End If

					Me.NotifyPropChange(PropertyIds.AllowMultipleInstances)
				End If
			End Set
		End Property

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
		Public Function ShouldSerializeAllowMultipleInstances() As Boolean
			' The default comes from the root tool. Without one, the value is never saved,
			' whatever it is.
			Return Me._rootTool IsNot Nothing AndAlso Me._allowMultipleInstances <> Me._rootTool.DefaultAllowMultipleInstances
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetAllowMultipleInstances()
			If Me._rootTool IsNot Nothing Then
				Me.AllowMultipleInstances = Me._rootTool.DefaultAllowMultipleInstances
			Else
				' Without a root tool the field is written directly. That path has no
				' notification, no instance removal and no modify check, and it leaves the
				' initialized flag as it was.
				Me._allowMultipleInstances = True
			End If
		End Sub


		' GENERIC CATEGORY TYPE CONVERTER
		''' <summary>
		''' TypeConverter to create a drop-down list of existing categories.
		''' </summary>
		Friend Class CategoryTypeConverter
			Inherits System.ComponentModel.StringConverter

			Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
				Return True
			End Function

			Public Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
				' Outside a property grid context, or when the props have no manager yet, the
				' plain string converter's values are used.
				If Not context Is Nothing AndAlso TypeOf context.Instance Is SharedProps Then
					Dim manager As UltraToolbarsManager = DirectCast(context.Instance, SharedProps).ToolbarsManager

					' if we can get to the manager
					'
					If Not manager Is Nothing Then
						Dim categories As New ArrayList()

						Dim categoryString As String

						' add the category of each of the tools to the list of categories (avoid duplicates)
						'
						For Each tool As ToolBase In manager.Tools
							' CategoryResolved is used, so a tool with an empty Category
							' contributes whatever it resolves to.
							categoryString = tool.CategoryResolved

							' Contains is case-sensitive while the sort below is not. "File" and
							' "file" are both listed, next to each other.
							If Not categories.Contains(categoryString) Then
								categories.Add(categoryString)
							End If
						Next

						' sort the array and return it in the standard values collection
						'
						categories.Sort(New System.Collections.CaseInsensitiveComparer())
						Return New System.ComponentModel.TypeConverter.StandardValuesCollection(categories)
					End If
				End If
				Return MyBase.GetStandardValues(context)
			End Function
		End Class

		<System.ComponentModel.LocalizableAttribute(True), TypeConverter(GetType(SharedProps.CategoryTypeConverter)), LocalizedCategory("LC_Data"), LocalizedDescription("LD_SharedProps_P_Category")> _
		Public Property Category() As String
			Get
				Return Me._category
			End Get
			Set(ByVal Value As String)
				If Me._category <> Value Then
					Me.VerifyCanBeModified()

					Me._category = Value

					Me.NotifyPropChange(PropertyIds.Category)
				End If
			End Set
		End Property

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
		Public Function ShouldSerializeCategory() As Boolean
			If Me._category <> String.Empty Then
				Return True
			End If
			Return False
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetCategory()
			Me.Category = String.Empty
		End Sub

		''' <summary>
		''' Value displayed in the Toolbar Customization dialog to describe the tool. 
		''' </summary>
		<System.ComponentModel.LocalizableAttribute(True), LocalizedCategory("LC_Data"), LocalizedDescription("LD_SharedProps_P_CustomizerDescription")> _
		Public Property CustomizerDescription() As String
			Get
				Return Me._customizerDescription
			End Get
			Set(ByVal Value As String)
				If Me._customizerDescription <> Value Then
					Me.VerifyCanBeModified()

					Me._customizerDescription = Value

					Me.NotifyPropChange(PropertyIds.CustomizerDescription)
				End If
			End Set
		End Property

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
		Public Function ShouldSerializeCustomizerDescription() As Boolean
			If Me._customizerDescription <> String.Empty Then
				Return True
			End If
			Return False
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetCustomizerDescription()
			Me.CustomizerDescription = String.Empty
		End Sub


		''' <summary>
		''' Caption displayed for the tool in the Toolbar Customization dialog.
		''' </summary>
		<System.ComponentModel.LocalizableAttribute(True), LocalizedDescription("LD_SharedProps_P_CustomizerCaption"), LocalizedCategory("LC_Data")> _
		Public Property CustomizerCaption() As String
			Get
				Return Me._customizerCaption
			End Get
			Set(ByVal Value As String)
				If Me._customizerCaption <> Value Then
					Me.VerifyCanBeModified()

					Me._customizerCaption = Value

					Me.NotifyPropChange(PropertyIds.CustomizerCaption)
				End If
			End Set
		End Property

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
		Public Function ShouldSerializeCustomizerCaption() As Boolean
			If Me._customizerCaption <> String.Empty Then
				Return True
			End If

			Return False
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetCustomizerCaption()
			Me.CustomizerCaption = String.Empty
		End Sub


		''' <summary>
		''' Specifies whether or not the associated tool is enabled (usable).
		''' </summary>
		<LocalizedDescription("LD_SharedProps_P_Enabled"), LocalizedCategory("LC_Behavior")> _
		Public Property Enabled() As Boolean
			Get
				Return Me._enabled
			End Get
			Set(ByVal Value As Boolean)
				If Value <> Me._enabled Then
					Me.VerifyCanBeModified()

					Me._enabled = Value

					Me.NotifyPropChange(PropertyIds.Enabled)
				End If
			End Set
		End Property

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
		Public Function ShouldSerializeEnabled() As Boolean
			Dim defaultValue As Boolean = True

			Return Me._enabled <> defaultValue
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetEnabled()
			Me.Enabled = True
		End Sub


		''' <summary>
		''' Sets or gets the order of the tool instance in the target tools collection relative to other instances in the collection. 
		''' </summary>
		<LocalizedDescription("LD_SharedProps_P_MergeOrder"), LocalizedCategory("LC_Appearance")> _
		Public Property MergeOrder() As Integer
			Get
				Return Me._mergeOrder
			End Get
			Set(ByVal Value As Integer)
				If Value <> Me._mergeOrder Then
					Me.VerifyCanBeModified()

					Me._mergeOrder = Value

					Me.NotifyPropChange(PropertyIds.MergeOrder)
				End If
			End Set
		End Property

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
		Public Function ShouldSerializeMergeOrder() As Boolean
			Return Me._mergeOrder <> 0
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetMergeOrder()
			Me.MergeOrder = 0
		End Sub


		''' <summary>
		''' Determines how the tool will respond to a menu merge.
		''' </summary>
		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_SharedProps_P_MergeType")> _
		Public Property MergeType() As MenuMergeType
			Get
				Return Me._mergeType
			End Get
			Set(ByVal Value As MenuMergeType)
				If Value <> Me._mergeType Then
					Me.VerifyCanBeModified()

					' validate the value
					If Not [Enum].IsDefined(GetType(MenuMergeType), Value) Then
						Throw New InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_46"))
					ElseIf Value = MenuMergeType.MergeItems AndAlso Me.Tool IsNot Nothing AndAlso Me.Tool.UnderlyingTool IsNot Nothing AndAlso _
						Not TypeOf Me.Tool.UnderlyingTool Is PopupMenuTool Then
						Throw New InvalidEnumArgumentException("Invalid value for MergeType!  Only PopupMenuTools can have a MergeType of 'MergeItems'.")
					End If

					Me._mergeType = Value

					Me.NotifyPropChange(PropertyIds.MergeType)
				End If
			End Set
		End Property

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
		Public Function ShouldSerializeMergeType() As Boolean
			Return Me._mergeType <> MenuMergeType.[Default]
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetMergeType()
			Me.MergeType = Infragistics.Win.UltraWinToolbars.MenuMergeType.[Default]
		End Sub


		''' <summary>
		''' Gets or sets a value that specifies the priority of the associated tool.
		''' </summary>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_SharedProps_P_Priority")> _
		Public Property Priority() As Integer
			Get
				Return Me._priority
			End Get
			Set(ByVal Value As Integer)
				If Value <> Me._priority Then
					Me.VerifyCanBeModified()

					Me._priority = Value

					Me.NotifyPropChange(PropertyIds.Priority)
				End If
			End Set
		End Property

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
		Public Function ShouldSerializePriority() As Boolean
			' Only positive priorities are saved. A negative priority is treated like the default
			' 0 here.
			Return (Me._priority > 0)
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetPriority()
			Me.Priority = 0
		End Sub

#End Region ' Browsable Properties

#Region "Non-Browsable Properties"

		''' <summary>
		''' Property which returns the root instance of the tool
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property RootTool() As ToolBase
			Get
				Return Me._rootTool
			End Get
		End Property

		''' <summary>
		''' Defines the Shortcut key for the associated tool
		''' </summary>
		<LocalizedDescription("LD_SharedProps_P_Shortcut"), LocalizedCategory("LC_Behavior")> _
		Public Property Shortcut() As Shortcut
			Get
				Return Me._shortcut
			End Get
			Set(ByVal value As Shortcut)
				' always reset the customized shortcut when this property is set.
				'
				Me.ResetCustomizedShortcut()

				If value <> Me._shortcut Then
					Me.VerifyCanBeModified()

					Me._shortcut = value

					Me.NotifyPropChange(PropertyIds.Shortcut)

					' invalidate the shortcut string
					Me._shortcutString = String.Empty
				End If
			End Set
		End Property

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
		Public Function ShouldSerializeShortcut() As Boolean
			Return Me._shortcut <> Shortcut.None
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetShortcut()
			' Nothing for this enum is 0, which is Shortcut.None, the value that
			' ShouldSerializeShortcut treats as the default.
			Me.Shortcut = Nothing
		End Sub


		''' <summary>
		''' Determines whether a Tool is available in the Toolbar Customization dialog. 
		''' </summary>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_SharedProps_P_ShowInCustomizer")> _
		Public Property ShowInCustomizer() As Boolean
			Get
				Return Me._showInCustomizer
			End Get
			Set(ByVal Value As Boolean)
				If Value <> Me._showInCustomizer Then
					Me.VerifyCanBeModified()

					Me._showInCustomizer = Value
					Me.showInCustomizerInitialized = True

					Me.NotifyPropChange(PropertyIds.ShowInCustomizer)
				End If
			End Set
		End Property

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
		Public Function ShouldSerializeShowInCustomizer() As Boolean
			Dim defaultValue As Boolean = True
			Return Me._showInCustomizer <> defaultValue
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetShowInCustomizer()
			Me.ShowInCustomizer = True
		End Sub

		''' <summary>
		''' Determines whether the tool expands to adjust its size to accomodate the width of the toolbar.
		''' </summary>
		<LocalizedDescription("LD_SharedProps_P_Spring"), LocalizedCategory("LC_Behavior")> _
		Public Property Spring() As Boolean
			Get
				Return Me._spring
			End Get
			Set(ByVal Value As Boolean)
				If Value <> Me._spring Then
					Me.VerifyCanBeModified()

					Me._spring = Value

					Me.NotifyPropChange(PropertyIds.Spring)
				End If
			End Set
		End Property

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetSpring()
			Me.Spring = False
		End Sub

		''' <summary>
		''' Collection of tools representing the instances of this tool
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property ToolInstances() As ToolsCollection
			Get
				' Created on first access. The collection is owned by this object and reports
				' itself read-only through IToolsCollectionOwner.
				If Me._toolInstances Is Nothing Then
					Me._toolInstances = New ToolsCollection(Me)
				End If

				Return Me._toolInstances
			End Get
		End Property

#End Region ' Non-Browsable Properties

#Region "Public Properties"

		''' <summary>
		''' Specifies the text that will appear in a ToolTip.
		''' </summary>
		<LocalizedDescription("LD_SharedProps_P_ToolTipText"), LocalizedCategory("LC_Data"), System.ComponentModel.Localizable(True)> _
		Public Property ToolTipText() As String
			Get
				Return Me._toolTipText
			End Get
			Set(ByVal Value As String)
				If Me._toolTipText <> Value Then
					Me.VerifyCanBeModified()

					Me._toolTipText = Value

					Me.NotifyPropChange(PropertyIds.ToolTipText)
				End If
			End Set
		End Property

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
		Public Function ShouldSerializeToolTipText() As Boolean
			If Me._toolTipText <> String.Empty Then
				Return True
			End If
			Return False
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetToolTipText()
			Me.ToolTipText = String.Empty
		End Sub


		''' <summary>
		''' Specifies whether or not to display the associated tool.
		''' </summary>
		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_SharedProps_P_Visible")> _
		Public Property Visible() As Boolean
			Get
				Return Me._visible
			End Get
			Set(ByVal Value As Boolean)
				If Value <> Me._visible Then
					Me.VerifyCanBeModified()

					Me._visible = Value

					Me.NotifyPropChange(PropertyIds.Visible)
				End If
			End Set
		End Property

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
		Public Function ShouldSerializeVisible() As Boolean
			Dim defaultValue As Boolean = True
			Return Me._visible <> defaultValue
		End Function

		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
		Public Sub ResetVisible()
			Me.Visible = True
		End Sub

#End Region ' Public Properties

#Region "Internal Properties"

		Friend Property CustomizedShortcut() As Shortcut
			Get
				Return Me._customizedShortcut
			End Get
			Set(ByVal Value As Shortcut)
				' compare to ensure that another property isn't being set, and the shortcut
				' nevertheless stays the same.
				'
				If Value <> Me._customizedShortcut OrElse CInt(Value) = 0 Then
					Me._customizedShortcut = Value
					Me._isShortcutCustomized = True

					' invalidate the shortcut string
					Me._shortcutString = String.Empty

					ToolbarsManager.DirtyAllElements()
				End If
			End Set
		End Property

		Friend ReadOnly Property Events() As System.ComponentModel.EventHandlerList
			Get
				If Me._events Is Nothing Then
					Me._events = New System.ComponentModel.EventHandlerList
				End If

				Return Me._events
			End Get
		End Property

		Friend ReadOnly Property IsShortcutCustomized() As Boolean
			Get
				Return Me._isShortcutCustomized
			End Get
		End Property


		''' <summary>
		''' Property which will return a string based on the effective shortcut and the
		''' string for that shortcut in the current culture. This property will return
		''' an empty string if this effective shortcut has no value.
		''' </summary>
		''' <remarks><p class="note">Any security exception raised while building the
		''' string will be caught and this property will return an empty string.</p></remarks>
		Friend ReadOnly Property ShortcutString() As String
			Get
				' Tool is the root tool, so this requires one. The resolved shortcut may be the
				' customized one rather than _shortcut.
				Dim shortcut As Shortcut = Me.Tool.ShortcutResolved

				' Since the shortcut may be cached, validate it against what is cached.
				'
				If shortcut = 0 Then
					Return String.Empty
				End If

				' The cache is reused only while it is non-empty and was built for this same
				' resolved shortcut. For example, after a customization changes Ctrl+S to Ctrl+D,
				' the values differ and the text is rebuilt.
				If Me._shortcutString <> String.Empty AndAlso shortcut = Me.shortcutStringValue Then
					Return Me._shortcutString
				End If

				Try
					' The unmanaged-code permission is asserted before the localized lookup. A
					' SecurityException from this block returns empty text and leaves the previous
					' cache as it was.
					Dim unmanagedPermission As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
					unmanagedPermission.Assert()
					unmanagedPermission.Demand()

					Me._shortcutString = Utilities.GetLocalizedShortcutString(shortcut)
					' Records which shortcut the cached text belongs to, for the check above.
					Me.shortcutStringValue = shortcut
				Catch se As SecurityException
					Return String.Empty
				End Try

				Return Me._shortcutString
			End Get
		End Property

#End Region ' Internal Properties

#Region "Protected Properties"

		''' <summary>
		''' Property which returns the root instance of the tool
		''' </summary>
		Protected Friend Overrides ReadOnly Property Tool() As ToolBase
			Get
				Return Me._rootTool
			End Get
		End Property


		''' <summary>
		''' Property which returns the associated ToolbarManager if known (null otherwise)
		''' </summary>
		Protected Friend Overrides ReadOnly Property ToolbarsManager() As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
			Get
				If _rootTool IsNot Nothing Then
					Return _rootTool.ToolbarsManager
				End If

				Return Nothing
			End Get
		End Property

#End Region ' Protected Properties

#End Region ' Properties


		''' <summary>
		''' Resets all properties to their default values.
		''' </summary>
		Public Overrides Sub Reset()
			' The base reset runs first. Each reset below goes through its setter, so each one
			' runs the modify check and sends a notification. ResetShortcut also drops a
			' customized shortcut. ResetAllowMultipleInstances can remove extra instances when the
			' root default is False.
			MyBase.Reset()

			Me.ResetAccessibleDescription()
			Me.ResetAccessibleName()
			Me.ResetAccessibleRole()
			Me.ResetAllowMultipleInstances()
			Me.ResetCategory()
			Me.ResetCustomizerDescription()
			Me.ResetCustomizerCaption()
			Me.ResetEnabled()
			Me.ResetMergeOrder()
			Me.ResetMergeType()
			Me.ResetPriority()
			Me.ResetShortcut()
			Me.ResetShowInCustomizer()
			Me.ResetSpring()
			Me.ResetToolTipText()
			Me.ResetVisible()
		End Sub


		''' <summary>
		''' Clones this SharedProps instance
		''' </summary>
		''' <param name="rootTool">Tool which will be the owner of cloned SharedProps</param>
		Friend Function Clone(ByVal rootTool As ToolBase) As SharedProps
			Dim copy As New SharedProps()
			' The root tool is set first, so its defaults are applied. InitializeFrom then
			' overwrites them with the source values, so the copy keeps the source's
			' AllowMultipleInstances and ShowInCustomizer. Instances, events and extra props are
			' not copied; the copy starts with none.
			copy.InternalSetRootTool(rootTool)
			copy.InitializeFrom(Me)
			Return copy
		End Function


		''' <summary>
		''' Creates the extra storage for array of objects derives from this class
		''' and retrieves an object from that Array based on the specified index.
		''' </summary>
		''' <param name="extraSharedPropsIndex">The index of the object to get</param>
		''' <param name="totalExtraSharedProps">Total number of objects derived from SharedProps</param>
		Friend Function GetExtraSharedProps(ByVal extraSharedPropsIndex As Integer, ByVal totalExtraSharedProps As Integer) As Object
			' The array is sized only on the first Get or Set call. Later calls with a different
			' total neither grow nor shrink it. For example, a first total of 3 allows indexes 0
			' to 2 from then on. An unset slot returns Nothing.
			If extraSharedProps Is Nothing Then
				extraSharedProps = New Object(totalExtraSharedProps - 1) {}
			End If

			' Delegate checking if the index in range to the Array
			If extraSharedPropsIndex < 0 OrElse extraSharedPropsIndex > extraSharedProps.Length - 1 Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_48"))
			End If

			Return extraSharedProps(extraSharedPropsIndex)
		End Function


		''' <summary>
		''' Sets the root tool and initializes the defaults that depend on it.
		''' </summary>
		Friend Sub InternalSetRootTool(ByVal rootTool As ToolBase)
			Me._rootTool = rootTool

			' Each root-tool default is applied only while the value has not been set through its
			' property.
			If Me._rootTool IsNot Nothing AndAlso Me.allowMultipleInstancesInitialized = False Then
				Me._allowMultipleInstances = Me._rootTool.DefaultAllowMultipleInstances
			End If

			If Me._rootTool IsNot Nothing AndAlso Me.showInCustomizerInitialized = False Then
				Me._showInCustomizer = Me._rootTool.DefaultShowInCustomizer
			End If
		End Sub

		''' <summary>
		''' Re-initialize this object to match this of the source object
		''' </summary>
		Friend Overloads Sub InitializeFrom(ByVal sourceProps As SharedProps)
			MyBase.InitializeFrom(sourceProps)

			Me._category = sourceProps._category
			Me._customizerDescription = sourceProps._customizerDescription
			Me._customizerCaption = sourceProps._customizerCaption
			Me._toolTipText = sourceProps._toolTipText
			' shortcutStringValue is not copied. For a non-zero shortcut, the copy rebuilds the
			' text on its first ShortcutString read.
			Me._shortcutString = sourceProps._shortcutString
			Me._mergeOrder = sourceProps._mergeOrder
			Me._priority = sourceProps._priority
			Me._allowMultipleInstances = sourceProps._allowMultipleInstances
			Me._enabled = sourceProps._enabled
			Me._spring = sourceProps._spring
			Me._visible = sourceProps._visible
			Me._isShortcutCustomized = sourceProps._isShortcutCustomized
			Me._showInCustomizer = sourceProps._showInCustomizer
			Me._customizedShortcut = sourceProps._customizedShortcut
			Me._shortcut = sourceProps._shortcut
			Me._mergeType = sourceProps._mergeType

			Me._accessibleName = sourceProps._accessibleName
			Me._accessibleDescription = sourceProps._accessibleDescription

			Me._accessibleRole = sourceProps._accessibleRole
		End Sub

		''' <summary>
		''' Sets the internal shortcut string
		''' </summary>
		Friend Sub InitializeShortcutString(ByVal text As String)
			Me._shortcutString = text
		End Sub


		''' <summary>
		''' Removes instances of this tool when AllowMultipleInstances is changed to false
		''' </summary>
		''' <param name="leaveOneInstance">Specify true if one instance should be left in collection</param>
		Friend Sub RemoveToolInstancesHelper(ByVal leaveOneInstance As Boolean)
			' Nothing to do when there is no root tool, or when ToolInstances was never read,
			' which leaves the collection uncreated.
			If Me._rootTool Is Nothing _
			OrElse Me._toolInstances Is Nothing Then
				Return
			End If

			' Both loops run over the array taken here rather than over the collection.
			Dim instancesTools() As Object = Me._toolInstances.All

			Dim instancesCount As Integer = 0

			Dim tool As ToolBase

			For Each tool In instancesTools
				If tool.InstanceProps IsNot Nothing AndAlso tool.OwnerIsMenu AndAlso Not tool.OwningMenu.IsRootTool Then
					Dim menuCount As Integer = tool.OwningMenu.Tools.Count
				End If
			Next tool


			' The root tool, unowned instances and instances inside menus that are not root tools
			' are skipped and not counted. Every other instance is counted whether it is removed
			' or not. With leaveOneInstance True, the first counted instance stays. For example,
			' instances A, B and C on toolbars keep A and remove B and C.
			For Each tool In instancesTools

				' skip root tools
				'
				If tool.IsRootTool Then
					Continue For
				End If

				' skip tools without an owner
				If tool.OwnerIsNull Then
					Continue For
				End If

				' skip instances owned by a menu that is not a root tool
				If Not (tool.InstanceProps Is Nothing) _
					AndAlso tool.OwnerIsMenu AndAlso tool.OwningMenu.IsRootTool = False Then
					Continue For
				End If

				' if this is not the first instance remove it.
				'
				If Not leaveOneInstance OrElse instancesCount > 0 Then
					' remove the tool from the owner's collection.
					'
					If tool.OwnerIsMenu AndAlso tool.OwningMenu.IsRootTool Then
						tool.ParentCollection.Remove(tool)

					ElseIf tool.OwnerIsToolbar Then
						tool.ParentCollection.RemoveHelper(tool, False)
					End If
				End If

				instancesCount = instancesCount + 1
			Next tool
		End Sub

		''' <summary>
		''' Resets the CustomizedShortcut to none
		''' </summary>
		Friend Sub ResetCustomizedShortcut()
			' Nothing here is Shortcut.None. Unlike the CustomizedShortcut setter, this neither
			' clears the cached text nor redraws.
			Me._customizedShortcut = Nothing
			Me._isShortcutCustomized = False
		End Sub


		''' <summary>
		''' Sets the extra storage and an object on the Array of objects derived from this class
		''' </summary>
		''' <param name="extraSharedProps">The object to set on the Array</param>
		''' <param name="extraSharedPropsIndex">The index of the object to set</param>
		''' <param name="totalExtraSharedProps">Total number of objects derived from This class</param>
		Friend Sub SetExtraSharedProps(ByVal extraSharedProps As Object, ByVal extraSharedPropsIndex As Integer, ByVal totalExtraSharedProps As Integer)
			If Me.extraSharedProps Is Nothing Then
				Me.extraSharedProps = New Object(totalExtraSharedProps - 1) {}
			End If

			' The index is checked against the size fixed on the first call, not against
			' totalExtraSharedProps.
			If extraSharedPropsIndex < 0 OrElse extraSharedPropsIndex > Me.extraSharedProps.Length - 1 Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_48"))
			End If

			Me.extraSharedProps(extraSharedPropsIndex) = extraSharedProps
		End Sub

		''' <summary>
		''' Returns true if anything should be serialized.
		''' </summary>
		Protected Friend Overrides Function ShouldSerialize() As Boolean
			' The check stops at the first property that differs from its default.
			Return MyBase.ShouldSerialize() _
			OrElse Me.ShouldSerializeAccessibleDescription() _
			OrElse Me.ShouldSerializeAccessibleName() _
			OrElse Me.ShouldSerializeAccessibleRole() _
			OrElse Me.ShouldSerializeAllowMultipleInstances() _
			OrElse Me.ShouldSerializeCategory() _
			OrElse Me.ShouldSerializeCustomizerDescription() _
			OrElse Me.ShouldSerializeCustomizerCaption() _
			OrElse Me.ShouldSerializeEnabled() _
			OrElse Me.ShouldSerializeMergeOrder() _
			OrElse Me.ShouldSerializeMergeType() _
			OrElse Me.ShouldSerializePriority() _
			OrElse Me.ShouldSerializeShortcut() _
			OrElse Me.ShouldSerializeShowInCustomizer() _
			OrElse Me.ShouldSerializeSpring() _
			OrElse Me.ShouldSerializeToolTipText() _
			OrElse Me.ShouldSerializeVisible()
		End Function

#Region "IToolsCollectionOwner Members"

		''' <summary>
		''' The same key may appear several times in the instances collection.
		''' </summary>
		Private Function IToolsCollectionOwner_AllowDuplicateKeysInCollection(ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.AllowDuplicateKeysInCollection
			Return True
		End Function

		''' <summary>
		''' Tools with an empty key cannot be added.
		''' </summary>
		Private Function IToolsCollectionOwner_AllowEmptyKeysInCollection(ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.AllowEmptyKeysInCollection
			Return False
		End Function

		''' <summary>
		''' Tools are held as passed in, not cloned on add.
		''' </summary>
		Private Function IToolsCollectionOwner_CloneToolsWhenAddedToCollection(ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.CloneToolsWhenAddedToCollection
			Return False
		End Function

		Private Function IToolsCollectionOwner_CollectionIsReadOnly(ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.CollectionIsReadOnly
			Return True
		End Function

		Private ReadOnly Property IToolsCollectionOwner_ToolbarsManager() As UltraToolbarsManager Implements IToolsCollectionOwner.ToolbarsManager
			Get
				If Me._rootTool Is Nothing Then
					Return Nothing
				End If

				Return Me._rootTool.ToolbarsManager
			End Get
		End Property

		Private ReadOnly Property IToolsCollectionOwner_Object() As Object Implements IToolsCollectionOwner.[Object]
			Get
				Return Me
			End Get
		End Property

		''' <summary>
		''' Notifies the owner when a Tool is added to a collection.
		''' </summary>
		Private Sub IToolsCollectionOwner_OnToolAddedToCollection(ByVal tool As ToolBase, ByVal toolsCollection As ToolsCollectionBase) Implements IToolsCollectionOwner.OnToolAddedToCollection
		End Sub

		Private Sub IToolsCollectionOwner_OnBeforeToolRemovedFromCollection(ByVal tool As ToolBase, ByVal toolsCollection As ToolsCollectionBase) Implements IToolsCollectionOwner.OnBeforeToolRemovedFromCollection
		End Sub

		Private Sub IToolsCollectionOwner_OnToolRemovedFromCollection(ByVal tool As ToolBase, ByVal toolsCollection As ToolsCollectionBase) Implements IToolsCollectionOwner.OnToolRemovedFromCollection
		End Sub

		''' <summary>
		''' Only types derived from ToolBase are accepted. ToolBase itself fails this test.
		''' </summary>
		Private Function IToolsCollectionOwner_CanAddType(ByVal type As Type, ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.CanAddType
			Return type.IsSubclassOf(GetType(ToolBase))
		End Function

#End Region

#Region "Member Variables"

		Private _accessibleName As String
		Private _accessibleDescription As String
		Private _rootTool As ToolBase = Nothing
		Private _toolInstances As ToolsCollection = Nothing
		Private _category As String = String.Empty
		Private _customizerDescription As String = String.Empty
		Private _customizerCaption As String = String.Empty
		Private _toolTipText As String = String.Empty
		Private _shortcutString As String = String.Empty
		Private _mergeOrder As Integer = 0
		Private _priority As Integer = 0
		Private _allowMultipleInstances As Boolean = True
		Private allowMultipleInstancesInitialized As Boolean = False
		Private _enabled As Boolean = True
		Private _spring As Boolean = False
		Private _visible As Boolean = True
		Private _isShortcutCustomized As Boolean = False
		Private _showInCustomizer As Boolean = True
		Private showInCustomizerInitialized As Boolean = False
		Private _customizedShortcut As Shortcut = Nothing
		Private _shortcut As Shortcut = Nothing
		Private _mergeType As MenuMergeType = MenuMergeType.[Default]
		' this is an array of Objects to be access by the derived class based on an index
		Private extraSharedProps() As Object = Nothing
		Private _events As System.ComponentModel.EventHandlerList = Nothing
		Private _accessibleRole As AccessibleRole = CType(-1, AccessibleRole)
		' shortcut for which the cached shortcut string was built.
		Private shortcutStringValue As Shortcut = Nothing

#End Region ' Member Variables

	End Class

#End Region ' SharedProps Class

End Namespace
