#Region "Imports"

Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.ComponentModel
Imports System.Reflection
Imports Infragistics.Win.UltraWinToolbars.Design
Imports Infragistics.Shared.Serialization
Imports System.Runtime.Serialization
Imports System.Drawing.Design
Imports Infragistics.Shared
Imports Infragistics.Win.Pager
Imports System.Windows.Forms.Design

#End Region

Namespace Infragistics.Win.UltraWinToolbars

#Region "TaskPaneTool Class"

    ''' <summary>
    ''' Represents a tool that is used to display content in an UltraTaskPaneToolbar.
    ''' </summary>
    ''' <seealso cref="UltraToolbarsManager"/>
    ''' <seealso cref="UltraToolbarsManager.TaskPaneToolbar"/>
    ''' <seealso cref="UltraToolbarsManager.Tools"/>
    ''' <seealso cref="UltraTaskPaneToolbar"/>
    ''' <seealso cref="UltraTaskPaneToolbar.SelectedTaskPaneTool"/>
    ''' <seealso cref="UltraToolbarsManager.TaskPaneToolClicked"/>
    ''' <seealso cref="UltraTaskPaneToolbar.ToolClick"/>
    ''' <seealso cref="Control"/>
    <Serializable()> _
    <TypeConverter(GetType(TaskPaneTool.TaskPaneToolConverter))> _
    Public Class TaskPaneTool
        Inherits ToolBase
        Implements ISerializable

#Region "Member Variables"

        ''' <summary>
        ''' Values read by the deserialization constructor are staged here. Initialize moves them
        ''' into the shared props and then clears this field.
        ''' </summary>
        Dim serializedPropsValue As TaskPaneToolExtraSharedProps = Nothing
        ''' <summary>
        ''' Name of the hosted control, taken from serialized data or copied from a source tool.
        ''' Initialize resolves it through the manager, and assigning Control clears it.
        ''' </summary>
        Dim controlName As String = Nothing

#End Region ' Member Variables

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new <b>TaskPaneTool</b> instance.
        ''' </summary>
        ''' <param name="key">The unique key for the tool.</param>
        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        ''' <summary>
        ''' Initializes a new <see cref="TaskPaneTool"/> object from serialized data.
        ''' </summary>
        ''' <param name="info">Serialization information</param>
        ''' <param name="context">Streaming context</param>
        ''' <remarks>
        ''' <p class="note">
        ''' <b>Note:</b> This method does not preserve the Tool instances.
        ''' To serialize the instances also, you can use the Serialize and Deserialize methods of UltraToolbarsManager control.
        ''' </p>
        ''' </remarks>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            ' Entries are staged in SerializedProps and not in ExtraSharedProps. Initialize copies
            ' them over once the tool is in a collection. Entry names not listed here are ignored.
            For Each entry As SerializationEntry In info
                Select Case entry.Name
                    Case "Control"
                        controlName = DirectCast(Utils.DeserializeProperty(entry, GetType(String), Me.controlName), String)
                    Case "HeaderCaption"
                        SerializedProps.headerCaptionValue = DirectCast(Utils.DeserializeProperty(entry, GetType(String), SerializedProps.headerCaptionValue), String)
                    Case "ResizeMode"
                        SerializedProps.resizeModeValue = DirectCast(Utils.DeserializeProperty(entry, GetType(TaskPaneToolResizeMode), SerializedProps.resizeModeValue), TaskPaneToolResizeMode)
                    Case "AutoActivateControl"
                        SerializedProps.autoActivateControlValue = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), SerializedProps.autoActivateControlValue), DefaultableBoolean)
                End Select
            Next

        End Sub

#End Region ' Constructor

#Region "Properties"

#Region "AutoActivateControl"

        ''' <summary>
        ''' Returns or sets a value that determines whether the TaskPaneTool's Control is automatically activated when the tool is selected.
        ''' </summary>
        ''' <value>
        ''' <p>A DefaultableBoolean value - Specify True to have the Control automatically activated. Specify False if the Control is not automatically activated. The default is <b>Default</b>, which results in the Control being automatically activated when it is parented to its parent (i.e. is the SelectedTaskPaneTool).</p>
        ''' </value>
        ''' <remarks>
        ''' <p class="note">
        ''' <b>Note:</b> This property is available through the derived <see cref="TaskPaneTool" /> class and not through the underlying <see cref="ToolBase"/> class.
        ''' </p>
        ''' </remarks>
        <LocalizedDescription("LD_TaskPaneTool_P_AutoActivateControl")> _
        <LocalizedCategory("LC_Appearance")> _
        Public Property AutoActivateControl() As DefaultableBoolean
            Get
                Return Me.ExtraSharedProps.AutoActivateControl
            End Get
            Set(ByVal value As DefaultableBoolean)
                Me.ExtraSharedProps.AutoActivateControl = value
            End Set
        End Property

        ''' <summary>
        ''' Indicates whether the selected TaskPaneTool's <see cref="AutoActivateControl"/> should be serialized.
        ''' </summary>
        Protected Friend Function ShouldSerializeAutoActivateControl() As Boolean
            ' Only the root tool writes the shared value. Every instance reads the same
            ' ExtraSharedProps, so without this check each instance would write a copy of it.
            Return Me.IsRootTool AndAlso Me.ExtraSharedProps.AutoActivateControl <> DefaultableBoolean.Default
        End Function

        ''' <summary>
        ''' Resets the <b>AutoActivateControl</b> property to its default value of <b>Default</b>.
        ''' </summary>
        ''' <seealso cref="AutoActivateControl"/>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAutoActivateControl()
            Me.AutoActivateControl = DefaultableBoolean.Default
        End Sub

#End Region

#Region "HeaderCaption"

        ''' <summary>
        ''' Returns or sets the caption that is displayed in the UltraTaskPaneToolbar's header.
        ''' </summary>
        ''' <value>
        ''' <p class="body">
        ''' A String containing the header text.
        ''' </p>
        ''' </value>
        ''' <remarks>
        ''' <p class="note">
        ''' <b>Note:</b> This property is used to specify caption that is displayed in the header of the UltraTaskPaneToolbar when the tool is selected.
        ''' </p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_TaskPaneTool_P_HeaderCaption")> _
        Public Property HeaderCaption() As String
            Get
                Return Me.ExtraSharedProps.HeaderCaption
            End Get
            Set(ByVal value As String)
                Me.ExtraSharedProps.HeaderCaption = value
            End Set
        End Property

        ''' <summary>
        ''' Indicates whether the TaskPaneTool's <see cref="HeaderCaption"/> should be serialized.
        ''' </summary>
        Protected Friend Function ShouldSerializeHeaderCaption() As Boolean
            Return Me.IsRootTool AndAlso Me.ExtraSharedProps.HeaderCaption IsNot Nothing
        End Function

        ''' <summary>
        ''' Resets the <b>HeaderCaption</b> property to its default value of <b>Nothing</b>.
        ''' </summary>
        ''' <seealso cref="HeaderCaption"/>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetHeaderCaption()
            Me.HeaderCaption = Nothing
        End Sub

#End Region

#Region "OwningTaskPaneToolbar"

        Friend ReadOnly Property OwningTaskPaneToolbar() As UltraTaskPaneToolbar
            Get
                ' A tool on a toolbar is traced through that toolbar's TearawayToolOwner, and any
                ' other tool through its owning menu. The result is Nothing unless that owner sits
                ' on a toolbar that belongs to a task pane toolbar.
                Dim toolInstance As ToolBase = If(Me.OwnerIsToolbarInternal, Me.OwningToolbarInternal.TearawayToolOwner, Me.OwningMenuInternal)

                If toolInstance IsNot Nothing AndAlso toolInstance.OwnerIsToolbarInternal AndAlso toolInstance.OwningToolbarInternal.OwningTaskPaneToolbar IsNot Nothing Then
                    Return toolInstance.OwningToolbarInternal.OwningTaskPaneToolbar
                End If

                Return Nothing
            End Get
        End Property

#End Region

#Region "ResizeMode"

        ''' <summary>
        ''' Returns or sets a value determining the TaskPaneToolbar's layout settings when the TaskPaneTool is selected
        ''' </summary>
        ''' <value>
        ''' <P>A TaskPaneToolResizeMode value - Specify one of the following TaskPaneToolResizeMode values to set the TaskPaneToolbar's layout behavior when the tool is selected. The default is <b>Default</b> which result in the Toolbar using the <see cref="UltraTaskPaneToolbar.ToolResizeMode"/> property to determine its layout behavior.</P>
        ''' </value>
        ''' <remarks>
        ''' <p class="note">
        ''' <b>Note:</b> This property is available through the derived <see cref="TaskPaneTool" /> class and not through the underlying <see cref="ToolBase"/> class.
        ''' </p>
        ''' </remarks>
        ''' <seealso cref="TaskPaneToolResizeMode"/>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("")> _
        Public Property ResizeMode() As TaskPaneToolResizeMode
            Get
                Return Me.ExtraSharedProps.ResizeMode
            End Get
            Set(ByVal value As TaskPaneToolResizeMode)
                Me.ExtraSharedProps.ResizeMode = value
            End Set
        End Property

        ''' <summary>
        ''' Indicates whether the selected TaskPaneTool's <see cref="ResizeMode"/> should be serialized.
        ''' </summary>
        Protected Friend Function ShouldSerializeResizeMode() As Boolean
            Return Me.IsRootTool AndAlso Me.ExtraSharedProps.ResizeMode <> TaskPaneToolResizeMode.Default
        End Function

        ''' <summary>
        ''' Resets the <b>ResizeMode</b> property to its default value of <b>Default</b>.
        ''' </summary>
        ''' <seealso cref="ResizeMode"/>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetResizeMode()
            Me.ResizeMode = TaskPaneToolResizeMode.Default
        End Sub

#End Region

#Region "ResizeModeResolved"

        ''' <summary>
        ''' Resolution order: the tool's own value first, then the toolbar's value, then
        ''' AutoSizeBothDimensions. The toolbar's value counts only when
        ''' ShouldSerializeToolResizeMode reports that it was set.
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ResizeModeResolved() As TaskPaneToolResizeMode
            Get
                ' if the resize mode has been explicitly set on this tool instance, use it
                If Me.ResizeMode <> TaskPaneToolResizeMode.Default Then
                    Return Me.ResizeMode
                End If

                ' if the resize mode has been explicitly set at the toolbar level,
                ' use the toolbar's value
                Dim toolbar As UltraTaskPaneToolbar = Me.OwningTaskPaneToolbar
                If toolbar IsNot Nothing AndAlso toolbar.ShouldSerializeToolResizeMode() Then
                    Return toolbar.ToolResizeMode
                End If

                ' otherwise return the default
                Return TaskPaneToolResizeMode.AutoSizeBothDimensions
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Staging holder owned by this tool alone and created on first use. It is never put into
        ''' the shared props slot.
        ''' </summary>
        Private ReadOnly Property SerializedProps() As TaskPaneToolExtraSharedProps
            Get
                If serializedPropsValue Is Nothing Then
                    serializedPropsValue = New TaskPaneToolExtraSharedProps(Me)
                End If

                Return serializedPropsValue
            End Get
        End Property

#End Region ' Properties

#Region "Methods"

        ''' <summary>
        ''' Called after a control is set on the tool
        ''' </summary>
        Friend Sub OnControlSet()
            ' Skipped while there is no manager, or the manager is not initialized or is loading.
            If Me.ToolbarsManager Is Nothing OrElse Not Me.ToolbarsManager.Initialized OrElse Me.ToolbarsManager.Loading Then
                Return
            End If

            ' The control is shared across the set, so every instance is checked. An attached
            ' instance is replaced by its parent tool. Only a toolbar whose selected tool is that
            ' instance re-parents the control.
            For Each tool As ToolBase In Me.SharedProps.ToolInstances
                Dim tool1 As ToolBase = tool
                If tool1.AttachedParentTool IsNot Nothing Then
                    tool1 = tool1.AttachedParentTool
                End If

                Dim toolbar As UltraTaskPaneToolbar = TryCast(tool1.OwningToolbar, UltraTaskPaneToolbar)
                If toolbar IsNot Nothing AndAlso toolbar.SelectedTaskPaneTool Is tool1 Then
                    toolbar.EnsureSelectedToolControlIsParented()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Keeps the hosted control's Visible in step with the tool's resolved visibility. It hides
        ''' the control whenever the tool is not visible. It shows the control again only when its
        ''' parent is an UltraPagerContentControl, so a control that sits elsewhere is never made
        ''' visible from here.
        ''' </summary>
        Private Sub SynchronizeVisibleSetting()
            If Me.ToolbarsManager Is Nothing OrElse Not Me.ToolbarsManager.Initialized OrElse Me.ToolbarsManager.Loading Then
                Return
            End If

            Dim control As System.Windows.Forms.Control = Me.ExtraSharedProps.Control
            If control Is Nothing Then
                Return
            End If

            Try
                ' A UIPermission for SafeTopLevelWindows is asserted before Visible is changed.
                ' Any exception in this block is swallowed, so visibility syncing never throws to
                ' the property getter or to the change notifications that call it.
                Dim perm As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.SafeTopLevelWindows)
                perm.Assert()

                Dim tool As ToolBase
                ' An instance attached to a parent tool takes its visibility from that parent
                ' tool, not from itself.
                If Me.AttachedParentTool IsNot Nothing Then
                    tool = Me.AttachedParentTool
                Else
                    tool = Me
                End If

                Dim visible As Boolean = tool.VisibleResolved
                If visible = False Then
                    ' Visible is written only when it differs from the target value.
                    If control.Visible Then
                        control.Visible = False
                    End If
                Else
                    If control.Visible = False AndAlso TypeOf control.Parent Is UltraPagerContentControl Then
                        control.Visible = True
                    End If
                End If

            Catch

            End Try
        End Sub

#Region "Overrides"

        ''' <summary>
        ''' Creates a copy of the tool.
        ''' </summary>
        Protected Friend Overrides Function Clone(ByVal cloneNewInstance As Boolean) As ToolBase
            ' The clone gets the same key. When cloneNewInstance is True, InitializeFrom does not
            ' copy the task-pane values or the control name.
            Dim newTool As New TaskPaneTool(Me.Key)
            newTool.InitializeFrom(Me, cloneNewInstance)
            Return newTool
        End Function

        Protected Overrides ReadOnly Property DefaultAccessibleRole() As AccessibleRole
            Get
                Return AccessibleRole.None
            End Get
        End Property

        Protected Overrides ReadOnly Property DefaultAction() As String
            Get
                Return Nothing
            End Get
        End Property


        ''' <summary>
        ''' The tool has no toolbar UI element, and it is shown on menus only, never on horizontal
        ''' or vertical toolbars.
        ''' </summary>
        Protected Friend Overrides Function GetToolbarUIElementType() As Type
            Return Nothing
        End Function

        Protected Friend Overrides ReadOnly Property IsVisibleOnMenus() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property IsVisibleOnToolbars() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property IsVisibleOnVerticalToolbars() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend Overrides Sub OnShortcutKeyPressed()

            ' A shortcut key behaves exactly like a click.
            Me.OnToolClick()
        End Sub

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            MyBase.OnSubObjectPropChanged(propChange)

            ' Any sub-object change triggers a visibility sync again.
            Me.SynchronizeVisibleSetting()
        End Sub

        Protected Friend Overrides Sub OnToolClick()
            Dim toolInstance As TaskPaneTool = Me

            ' When the manager owns this tool, the click goes to the first instance in the set
            ' that is visible. An instance that is not a TaskPaneTool is replaced by its
            ' UnderlyingTool. If no instance is visible, this instance is used.
            Dim manager As UltraToolbarsManager = TryCast(Me.OwnerInternal, UltraToolbarsManager)

            If manager IsNot Nothing Then
                For Each tool As ToolBase In Me.SharedProps.ToolInstances
                    Dim paneTool As TaskPaneTool = TryCast(If(TypeOf tool Is TaskPaneTool, tool, tool.UnderlyingTool), TaskPaneTool)

                    If paneTool IsNot Nothing AndAlso paneTool.VisibleResolved Then
                        toolInstance = paneTool
                        Exit For
                    End If
                Next tool
            End If

            Dim owningToolbar As UltraTaskPaneToolbar = toolInstance.OwningTaskPaneToolbar

            ' Without an owning task pane toolbar, the click does nothing.
            If owningToolbar IsNot Nothing Then
                owningToolbar.OnTaskPaneToolClick(toolInstance)
            End If
        End Sub

        Protected Friend Overrides Sub OnVisibleChanged()

            ' The sync happens before the base notification, so handlers already see the control's
            ' updated visibility.
            Me.SynchronizeVisibleSetting()
            MyBase.OnVisibleChanged()
        End Sub


#End Region ' Overrides

#End Region ' Methods

#Region "ControlContainerTool Interface"

#Region "Control"

        ''' <summary>
        ''' Returns or sets the control that will be contained in the TaskPaneTool.
        ''' </summary>
        ''' <value>
        ''' <p class="body">
        ''' A Control object.
        ''' </p>
        ''' </value>
        ''' <remarks>
        ''' <p class="body">
        ''' Note: Only one <see cref="TaskPaneTool"/> instance in each <i>set</i> of <see cref="TaskPaneTool"/> instances may have a Control associated with it at any one time. A NotSupportedException will be thrown if this Control Property is set to a Control object that is already in use by another tool in a different set.
        ''' </p>
        ''' <p class="note">
        ''' <b>Note:</b> This property is available through the derived <see cref="TaskPaneTool" /> class and not through the underlying <see cref="ToolBase"/> class.
        ''' </p>
        ''' </remarks>
        <LocalizedCategory("LC_Data")> _
        <LocalizedDescription("LD_ControlContainerTool_P_Control")> _
        <TypeConverter(GetType(ContainerToolControlConverter))> _
        <Browsable(True)> _
        <EditorBrowsable(EditorBrowsableState.Always)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Overrides Property Control() As System.Windows.Forms.Control
            Get
                ' Reading Control also syncs the control's visibility with the tool.
                Me.SynchronizeVisibleSetting()

                Return Me.ExtraSharedProps.Control
            End Get
            Set(ByVal value As System.Windows.Forms.Control)
                ' Assigning the same control returns early, and the pending control name is kept.
                If value Is Me.ExtraSharedProps.Control Then
                    Return
                End If

                ' Don't allow a container tool to have the same control
                ' as another container.
                '
                Dim toolWithControl As ToolBase = Nothing

                ' The duplicate check is skipped when the value is Nothing, when there is no
                ' manager, or while the manager is loading. A control held by a tool with
                ' different SharedProps throws NotSupportedException. Instances within one set may
                ' share the control.
                If Me.ToolbarsManager IsNot Nothing AndAlso Not (value Is Nothing) AndAlso Not Me.ToolbarsManager.Loading Then
                    Dim containerTool As ToolBase = Me.ToolbarsManager.GetControlContainerTool(value)

                    ' If another tool is using the control then raise an error.
                    If containerTool IsNot Nothing AndAlso _
                        Not (containerTool.SharedProps Is Me.SharedProps) Then
                        Throw New NotSupportedException(SR.GetString("LER_Exception_2", containerTool.ToString()))
                    End If
                End If

                Me.ExtraSharedProps.Control = value

                ' Clears the pending name so that Initialize and GetObjectData do not fall back to
                ' an outdated control.
                controlName = Nothing
            End Set
        End Property

        Protected Function ShouldSerializeControl() As Boolean
            Return Me.IsRootTool AndAlso Me.ExtraSharedProps.Control IsNot Nothing
        End Function

        ''' <summary>
        ''' Resets the Control property to its default value which is <b>null</b>.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetControl()
            Me.ExtraSharedProps.Control = Nothing
        End Sub

#End Region ' Control

#Region "IsControlContainer"

        ''' <summary>
        ''' Returns true if the ToolBase object contains a control.
        ''' </summary>
        ''' <value>
        ''' <p class="body">
        ''' True if the tool contains a control.
        ''' </p>
        ''' </value>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides ReadOnly Property IsControlContainer() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region ' IsControlContainer

#Region "IsContainedControlShared"

        Protected Friend Overrides ReadOnly Property IsContainedControlShared() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region ' IsContainedControlShared

#Region "ToolWithContainedControl"

        Protected Friend Overrides ReadOnly Property ToolWithContainedControl() As ToolBase
            Get
                Return Me.ExtraSharedProps.ToolWithControl
            End Get
        End Property

        Protected Friend Overrides Sub InternalSetToolWithContainedControl(ByVal tool As ToolBase)
            Me.ExtraSharedProps.ToolWithControl = tool
        End Sub

#End Region ' ToolWithContainedControl

#End Region ' ControlContainerTool Interface

#Region "Infrastructure"

#Region "Initialize"
        ''' <summary>
        ''' First, the staged values are copied into the shared props and the staging holder is
        ''' dropped. Then a pending control name is resolved through the manager, and the Control
        ''' setter applies its duplicate check.
        ''' </summary>
        Protected Friend Overrides Sub Initialize(ByVal parentCollection As ToolsCollectionBase)
            MyBase.Initialize(parentCollection)

            If serializedPropsValue IsNot Nothing Then
                Me.ExtraSharedProps.headerCaptionValue = serializedPropsValue.headerCaptionValue
                Me.ExtraSharedProps.resizeModeValue = serializedPropsValue.resizeModeValue
                Me.ExtraSharedProps.autoActivateControlValue = serializedPropsValue.autoActivateControlValue

                serializedPropsValue = Nothing
            End If

            If Me.controlName Is Nothing Then
                Return
            End If

            If Me.ToolbarsManager Is Nothing Then
                Return
            End If

            Me.Control = Me.ToolbarsManager.GetControlFromName(Me.controlName)
        End Sub
#End Region ' Initialize

#Region "InitializeFrom"

        Protected Friend Overrides Sub InitializeFrom(ByVal sourceTool As ToolBase, ByVal cloneNewInstance As Boolean)
            MyBase.InitializeFrom(sourceTool, cloneNewInstance)

            ' A source that is not a TaskPaneTool contributes only the base class values.
            If Not (TypeOf sourceTool Is TaskPaneTool) Then
                Return
            End If

            ' if we are cloning, then we are making a new instance so we don't
            ' need to worry about the control association.
            ' 
            If cloneNewInstance = False Then

                Me.ExtraSharedProps.headerCaptionValue = DirectCast(sourceTool, TaskPaneTool).ExtraSharedProps.HeaderCaption

                Me.ExtraSharedProps.resizeModeValue = DirectCast(sourceTool, TaskPaneTool).ExtraSharedProps.resizeModeValue
                Me.ExtraSharedProps.autoActivateControlValue = DirectCast(sourceTool, TaskPaneTool).ExtraSharedProps.autoActivateControlValue

                ' Only the name is copied, not the control reference, so this tool resolves its
                ' control later by name.
                Me.controlName = ((DirectCast(sourceTool, TaskPaneTool)).controlName)
            End If

        End Sub

#End Region ' InitializeFrom

#Region "GetObjectData"

        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)

            ' The control is saved by Name and found again on load with GetControlFromName. If no
            ' control is set, a pending name is written instead, which lets an unresolved name
            ' survive a round trip. An empty name is not written.
            If Me.ShouldSerializeControl() Then
                Utils.SerializeProperty(info, "Control", Me.Control.Name)

            Else
                If Not (Me.controlName Is Nothing) AndAlso Me.controlName.Length > 0 Then
                    Utils.SerializeProperty(info, "Control", Me.controlName)
                End If
            End If

            If Me.ShouldSerializeHeaderCaption() Then
                Utils.SerializeProperty(info, "HeaderCaption", Me.HeaderCaption)
            End If

            If Me.ShouldSerializeResizeMode() Then
                ' Enum values are stored as Integer.
                Utils.SerializeProperty(info, "ResizeMode", CInt(Me.ResizeMode))
            End If

            If Me.ShouldSerializeAutoActivateControl() Then
                Utils.SerializeProperty(info, "AutoActivateControl", CInt(Me.AutoActivateControl))
            End If
        End Sub

        Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            Me.GetObjectData(info, context)
        End Sub

#End Region ' GetObjectData

#Region "DefaultAllowMultipleInstances"
        ''' <summary>
        ''' By default only one instance is allowed, and the tool is left out of the customizer.
        ''' </summary>
        Protected Friend Overrides ReadOnly Property DefaultAllowMultipleInstances() As Boolean
            Get
                Return False
            End Get
        End Property
#End Region ' DefaultAllowMultipleInstances

#Region "DefaultShowInCustomizer"
        Protected Friend Overrides ReadOnly Property DefaultShowInCustomizer() As Boolean
            Get
                Return False
            End Get
        End Property
#End Region ' DefaultShowInCustomizer

#End Region ' Infrastructure

#Region "Structures"

        ''' <summary>
        ''' Holds the values shared by every instance in a tool set. A single object sits in one
        ''' extra shared-props slot, and owningTool is the set's root tool whenever one exists. Each
        ''' setter ignores an unchanged value, calls VerifyCanBeModified before changing anything,
        ''' and only then raises the property change.
        ''' </summary>
        Private Class TaskPaneToolExtraSharedProps

            Inherits SubObjectBase

            Private owningTool As TaskPaneTool = Nothing

            Friend Sub New(ByVal owningTool As TaskPaneTool)
                Me.owningTool = owningTool
            End Sub

            Private controlValue As System.Windows.Forms.Control = Nothing

            Private toolWithControlValue As ToolBase = Nothing

            Friend headerCaptionValue As String = Nothing
            Friend resizeModeValue As TaskPaneToolResizeMode = TaskPaneToolResizeMode.Default
            Friend autoActivateControlValue As DefaultableBoolean = DefaultableBoolean.Default

            Friend Property AutoActivateControl() As DefaultableBoolean
                Get
                    Return Me.autoActivateControlValue
                End Get
                Set(ByVal value As DefaultableBoolean)
                    If value <> Me.autoActivateControlValue Then
                        Me.owningTool.VerifyCanBeModified()

                        Me.autoActivateControlValue = value

                        Me.owningTool.CallNotifyPropChange(PropertyIds.AutoActivateControl)
                    End If
                End Set
            End Property

            Friend Property Control() As System.Windows.Forms.Control
                Get
                    Return Me.controlValue
                End Get
                Set(ByVal value As System.Windows.Forms.Control)
                    If value IsNot Me.controlValue Then
                        Me.owningTool.VerifyCanBeModified()

                        Me.controlValue = value
                        Me.owningTool.CallNotifyPropChange(PropertyIds.Control)

                        ' Runs after the change notification so that the selected task pane can
                        ' re-parent the new control.
                        Me.owningTool.OnControlSet()
                    End If
                End Set
            End Property

            Friend Property HeaderCaption() As String
                Get
                    Return Me.headerCaptionValue
                End Get
                Set(ByVal value As String)
                    ' String.Equals does not treat Nothing and "" as equal, so going from Nothing
                    ' to "" still counts as a change and raises a notification.
                    If String.Equals(value, Me.headerCaptionValue) Then
                        Return
                    End If

                    Me.owningTool.VerifyCanBeModified()

                    Me.headerCaptionValue = value

                    Me.owningTool.CallNotifyPropChange(PropertyIds.HeaderCaption)
                End Set
            End Property

            Friend Property ResizeMode() As TaskPaneToolResizeMode
                Get
                    Return Me.resizeModeValue
                End Get
                Set(ByVal value As TaskPaneToolResizeMode)
                    If value = Me.resizeModeValue Then
                        Return
                    End If

                    Me.owningTool.VerifyCanBeModified()

                    Me.resizeModeValue = value

                    Me.owningTool.CallNotifyPropChange(PropertyIds.ResizeMode)
                End Set
            End Property

            Friend Property ToolWithControl() As ToolBase
                Get
                    ' Reports no tool while the shared control has no parent. Exceptions from
                    ' reading Parent are ignored, and in that case the stored tool is returned.
                    If Me.toolWithControlValue Is Nothing Then
                        Return Nothing
                    End If
                    Try
                        If Not (Me.Control Is Nothing) _
                            AndAlso Me.Control.Parent Is Nothing Then

                            Return Nothing
                        End If
                    Catch
                    End Try
                    Return Me.toolWithControlValue
                End Get
                Set(ByVal value As ToolBase)
                    If value IsNot Me.toolWithControlValue Then
                        Me.toolWithControlValue = value
                    End If

                End Set
            End Property

        End Class

#End Region ' Structures

#Region "ExtraSharedProps"

        ''' <summary>
        ''' Reserves one slot past the base class count. This class's shared props live at index
        ''' MyBase.ExtraSharedPropsCount.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Protected Overrides ReadOnly Property ExtraSharedPropsCount() As Integer
            Get
                Return MyBase.ExtraSharedPropsCount + 1
            End Get
        End Property

        Private ReadOnly Property ExtraSharedProps() As TaskPaneToolExtraSharedProps
            Get
                ' Created on first access. The owner is the set's root tool when there is one, so
                ' every instance in the set reads and writes the same values.
                If Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount) Is Nothing Then
                    Dim tptool As TaskPaneToolExtraSharedProps

                    If Me.SharedProps.RootTool IsNot Nothing Then
                        tptool = New TaskPaneToolExtraSharedProps(TryCast(Me.SharedProps.RootTool, TaskPaneTool))
                    Else
                        tptool = New TaskPaneToolExtraSharedProps(Me)
                    End If

                    Me.SetExtraSharedProps(tptool, MyBase.ExtraSharedPropsCount)
                End If
                Return DirectCast(Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount), TaskPaneToolExtraSharedProps)
            End Get
        End Property

#End Region ' ExtraSharedProps

#Region "TaskPaneToolConverter"

        ''' <summary>
        ''' Converter used to convert TaskPaneTool instance code to InstanceDescriptor
        ''' </summary>
        Public Class TaskPaneToolConverter

            Inherits System.ComponentModel.ExpandableObjectConverter

            Public Overloads Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
                ' allow conversion to InstanceDescriptor
                If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
                    Return True
                End If
                Return MyBase.CanConvertTo(context, destinationType)
            End Function

            Public Overloads Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, _
                                                            ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, _
                                                            ByVal destinationType As System.Type) As Object

                If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
                    ' The designer emits New TaskPaneTool(key) through the public String
                    ' constructor. Only the key is passed in the constructor call.
                    Dim ci As ConstructorInfo = GetType(TaskPaneTool).GetConstructor(New Type() {GetType(String)})
                    Dim toolbar As TaskPaneTool = DirectCast(value, TaskPaneTool)
                    Return New InstanceDescriptor(ci, New Object() {toolbar.Key})

                Else
                    Return MyBase.ConvertTo(context, culture, value, destinationType)
                End If
            End Function

        End Class

#End Region ' TaskPaneToolConverter 

    End Class

#End Region ' TaskPaneTool Class

End Namespace
