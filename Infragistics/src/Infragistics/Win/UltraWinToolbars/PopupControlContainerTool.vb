' Implements a dropdown toolbar tool whose popup hosts an arbitrary Windows Forms control, and
' lets that control survive binary and designer serialization. The hosted control lives in an
' extra shared-props object, so every instance of the tool that shares the same SharedProps sees
' the same control. On deserialization only the control's name is known, so it is held in
' controlName until Initialize resolves it through the toolbars manager. The nested converter lets
' the designer rebuild the tool from its key. The nested props class also disables the control for
' the length of a runtime customize session.
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Runtime.Serialization
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>
    '''   A dropdown tool that hosts a control in its popup.
    ''' </summary>
    <Serializable()> _
    <TypeConverter(GetType(PopupControlContainerTool.PopupControlContainerToolConverter))> _
    Public Class PopupControlContainerTool
        Inherits PopupControlContainerToolBase
        Implements ISerializable

#Region "Member Variables"

        ''' <summary>
        ''' Control name read during deserialization and not yet resolved to a live control.
        ''' Assigning or resetting Control clears it, so a stale name is never written back out.
        ''' </summary>
        Private controlName As String = Nothing

#End Region

#Region "Constructors"

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        ''' <summary>
        ''' Reads only the "Control" entry, which holds a control name and not a control; the base
        ''' constructor restores everything else.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            For Each entry As SerializationEntry In info
                Select Case entry.Name
                    Case "Control"
                        Me.controlName = CStr(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), Me.controlName))
                End Select
            Next
        End Sub

#End Region

#Region "ISerializable"

        Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            Me.GetObjectData(info, context)
        End Sub

#End Region

#Region "Control Property"

        <TypeConverter(GetType(Infragistics.Win.UltraWinToolbars.Design.ContainerToolControlConverter)), _
         LocalizedDescription("LD_PopupControlContainerTool_P_Control"), _
         EditorBrowsable(EditorBrowsableState.Always), _
         LocalizedCategory("LC_Behavior"), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
         Browsable(True)> _
        Public Overrides Property Control() As System.Windows.Forms.Control
            Get
                Return Me.ExtraSharedProps.Control
            End Get
            Set(ByVal value As System.Windows.Forms.Control)
                ' Assigning the control that is already hosted does nothing, so no uniqueness
                ' check or change notification happens.
                If value IsNot Me.ExtraSharedProps.Control Then
                    If Me.ToolbarsManager IsNot Nothing Then
                        ' Another tool is rejected only when it has different SharedProps.
                        ' Instances of this same tool share props, so they may all host the one
                        ' control.
                        Dim tool As ToolBase = Me.ToolbarsManager.GetControlContainerTool(value)

                        ' the control may only be hosted by one tool
                        If tool IsNot Nothing AndAlso tool.SharedProps IsNot Me.SharedProps Then
                            Throw New NotSupportedException(SR.GetString("LER_Exception_2", tool.ToString()))
                        End If
                    End If

                    Me.ExtraSharedProps.Control = value
                    ' A control set directly replaces any pending deserialized name, so Initialize
                    ' will not overwrite it later.
                    Me.controlName = Nothing
                End If
            End Set
        End Property

        ''' <summary>
        ''' Only the root tool writes the control, so instances that share its props do not each
        ''' serialize it again.
        ''' </summary>
        Protected Function ShouldSerializeControl() As Boolean
            Return Me.IsRootTool AndAlso Me.ExtraSharedProps.Control IsNot Nothing
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetControl()
            Me.ExtraSharedProps.Control = Nothing
            Me.controlName = Nothing
        End Sub

#End Region

#Region "Base Class Overrides"

        Public Overrides Sub Reset()
            Me.ResetControl()
        End Sub

        ''' <summary>
        ''' Builds a fresh tool with the same key; InitializeFrom then copies base state and any
        ''' unresolved control name.
        ''' </summary>
        Protected Friend Overrides Function Clone(ByVal cloneNewInstance As Boolean) As ToolBase
            Dim tool As New PopupControlContainerTool(Me.Key)
            tool.InitializeFrom(Me, cloneNewInstance)
            Return tool
        End Function

        Protected Overrides ReadOnly Property DefaultAccessibleRole() As System.Windows.Forms.AccessibleRole
            Get
                Return System.Windows.Forms.AccessibleRole.ButtonDropDown
            End Get
        End Property

        ''' <summary>
        ''' Prefers the live control's Name. If there is none, a name that was deserialized but
        ''' never resolved is written back, so a round trip without a manager does not lose it. An
        ''' empty name is not written.
        ''' </summary>
        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)

            If Me.ShouldSerializeControl() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Control", Me.Control.Name)
                Return
            End If

            If Me.controlName IsNot Nothing AndAlso Me.controlName.Length > 0 Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Control", Me.controlName)
            End If
        End Sub

        Protected Friend Overrides Sub Initialize(ByVal parentCollection As ToolsCollectionBase)
            MyBase.Initialize(parentCollection)

            ' Nothing to resolve unless a name came from deserialization, and resolving needs a
            ' manager. Assigning Control through the property keeps the one-tool-per-control check
            ' and clears controlName.
            If Me.controlName Is Nothing Then
                Return
            End If

            If Me.ToolbarsManager Is Nothing Then
                Return
            End If

            ' resolve the deserialized control name
            Me.Control = Me.ToolbarsManager.GetControlFromName(Me.controlName)
        End Sub

        ''' <summary>
        ''' Carries over the unresolved name so a clone made before Initialize can still resolve the
        ''' control.
        ''' </summary>
        Protected Friend Overrides Sub InitializeFrom(ByVal sourceTool As ToolBase, ByVal cloneNewInstance As Boolean)
            MyBase.InitializeFrom(sourceTool, cloneNewInstance)

            If TypeOf sourceTool Is PopupControlContainerTool Then
                Me.controlName = CType(sourceTool, PopupControlContainerTool).controlName
            End If
        End Sub

        ''' <summary>
        ''' Stored in the shared props, so every instance that shares them reports the same current
        ''' host of the control.
        ''' </summary>
        Protected Friend Overrides Sub InternalSetToolWithContainedControl(ByVal tool As ToolBase)
            Me.ExtraSharedProps.ToolWithControl = tool
        End Sub

        Public Overrides ReadOnly Property IsControlContainer() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property IsContainedControlShared() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Customize-mode handling is delegated to the shared props. Their re-entry flag makes
        ''' repeated calls from several instances act only once.
        ''' </summary>
        Protected Friend Overrides Sub OnCustomizeModeBegin()
            Me.ExtraSharedProps.OnCustomizeModeBegin()
        End Sub

        Protected Friend Overrides Sub OnCustomizeModeEnd()
            Me.ExtraSharedProps.OnCustomizeModeEnd()
        End Sub

        Protected Friend Overrides ReadOnly Property ToolWithContainedControl() As ToolBase
            Get
                Return Me.ExtraSharedProps.ToolWithControl
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Protected Overrides ReadOnly Property ExtraSharedPropsCount() As Integer
            Get
                ' Reserves one slot after the base class's slots. If the base reports 2, slots 0
                ' and 1 stay with the base, this class uses slot 2, and it reports 3.
                Return MyBase.ExtraSharedPropsCount + 1
            End Get
        End Property

#End Region

#Region "ExtraSharedProps Property"

        ''' <summary>
        ''' Creates the props on first access and stores them in the reserved slot. Later reads
        ''' return the same object.
        ''' </summary>
        Private ReadOnly Property ExtraSharedProps() As PopupControlContainerToolExtraSharedProps
            Get
                If Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount) Is Nothing Then
                    Dim props As PopupControlContainerToolExtraSharedProps

                    ' The props are owned by the root tool when there is one, so modification
                    ' checks and change notifications go through the root and not through a copy.
                    If Me.SharedProps.RootTool IsNot Nothing Then
                        props = New PopupControlContainerToolExtraSharedProps(TryCast(Me.SharedProps.RootTool, PopupControlContainerTool))
                    Else
                        props = New PopupControlContainerToolExtraSharedProps(Me)
                    End If

                    Me.SetExtraSharedProps(props, MyBase.ExtraSharedPropsCount)
                End If

                Return CType(Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount), PopupControlContainerToolExtraSharedProps)
            End Get
        End Property

#End Region

#Region "PopupControlContainerToolConverter Class"

        ''' <summary>
        ''' Lets the designer serializer emit the tool as a call to the (String) constructor.
        ''' </summary>
        Public Class PopupControlContainerToolConverter
            Inherits ExpandableObjectConverter

            Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
                If destinationType Is GetType(InstanceDescriptor) Then
                    Return True
                End If

                Return MyBase.CanConvertTo(context, destinationType)
            End Function

            Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
                If destinationType Is GetType(InstanceDescriptor) Then
                    Dim ctor As System.Reflection.ConstructorInfo = GetType(PopupControlContainerTool).GetConstructor(New Type() {GetType(String)})
                    Dim tool As PopupControlContainerTool = CType(value, PopupControlContainerTool)

                    ' Passes only the key, and isComplete False tells the serializer to write the
                    ' remaining properties as separate statements.
                    Return New InstanceDescriptor(ctor, New Object() {tool.Key}, False)
                End If

                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End Function

        End Class

#End Region

#Region "PopupControlContainerToolExtraSharedProps Class"

        ''' <summary>
        ''' State shared by every instance of one tool: the hosted control, the tool currently
        ''' holding it, and its enabled state saved during customizing.
        ''' </summary>
        Private Class PopupControlContainerToolExtraSharedProps
            Inherits Infragistics.Shared.SubObjectBase

            Private enabledPreCustomize As Boolean
            Private owningTool As PopupControlContainerTool = Nothing
            Private containedControl As System.Windows.Forms.Control = Nothing
            Private toolWithControlValue As ToolBase = Nothing
            Private customizing As Boolean = False

            Friend Sub New(ByVal owningTool As PopupControlContainerTool)
                Me.owningTool = owningTool
            End Sub

            Friend Property Control() As System.Windows.Forms.Control
                Get
                    Return Me.containedControl
                End Get
                Set(ByVal value As System.Windows.Forms.Control)
                    ' VerifyCanBeModified runs before the field changes, so a rejected change
                    ' leaves the old control in place. Notification happens only on a real change.
                    If value IsNot Me.containedControl Then
                        Me.owningTool.VerifyCanBeModified()
                        Me.containedControl = value
                        Me.owningTool.CallNotifyPropChange(PropertyIds.Control)
                    End If
                End Set
            End Property

            Friend Property ToolWithControl() As ToolBase
                Get
                    ' A recorded holder counts only while the control is parented. An unparented
                    ' control reports no holder.
                    If Me.toolWithControlValue Is Nothing Then
                        Return Nothing
                    End If

                    ' Any exception raised while reading the parent is swallowed, and the stored
                    ' tool is returned.
                    Try
                        If Me.Control.Parent Is Nothing Then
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

            Friend Sub OnCustomizeModeBegin()
                ' The customizing flag stops a second Begin from overwriting the saved enabled
                ' state with False. Design mode is left alone, because there the control is not
                ' disabled.
                If Me.customizing OrElse Me.containedControl Is Nothing Then
                    Return
                End If

                If Me.owningTool.ToolbarsManagerInControl IsNot Nothing AndAlso Me.owningTool.ToolbarsManagerInControl.IsDesignMode Then
                    Return
                End If

                ' disable the control while customizing
                Me.customizing = True
                ' The current Enabled value is saved before disabling, so a control that was
                ' already disabled stays disabled after End.
                Me.enabledPreCustomize = Me.containedControl.Enabled
                Me.containedControl.Enabled = False
            End Sub

            Friend Sub OnCustomizeModeEnd()
                ' End without a matching Begin does nothing. If the control was removed in the
                ' meantime, only the flag is cleared.
                If Not Me.customizing Then
                    Return
                End If

                Me.customizing = False

                ' restore the enabled state
                If Me.containedControl IsNot Nothing Then
                    Me.containedControl.Enabled = Me.enabledPreCustomize
                End If
            End Sub

        End Class

#End Region

    End Class

End Namespace
