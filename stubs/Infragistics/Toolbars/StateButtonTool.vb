' Stand-in for the control vendor's StateButtonTool (Infragistics.Win.UltraWinToolbars): a button that stays down
' (Checked, shared by all instances of the tool) and may belong to an option set, where at most one is checked.
' Written from its callers in UltraWinToolbars.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Infragistics.Shared.Serialization

Namespace Infragistics.Win.UltraWinToolbars

    Public Enum StateButtonMenuDisplayStyle
        DisplayToolImage
        DisplayCheckmark
    End Enum

    <Serializable()> _
    Public Class StateButtonTool
        Inherits ButtonTool
        Implements ISerializable

        ''' <summary>The state every instance shares.</summary>
        Private Class StateButtonToolExtraSharedProps
            Friend isChecked As Boolean
            Friend optionSetKey As String = String.Empty
            Friend menuDisplayStyle As StateButtonMenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayToolImage
        End Class

        Private _serialized As StateButtonToolExtraSharedProps

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        Public Sub New(ByVal key As String, ByVal optionSetKey As String)
            MyBase.New(key)
            Me.ExtraSharedProps.optionSetKey = If(optionSetKey, String.Empty)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            Me._serialized = New StateButtonToolExtraSharedProps()
            For Each entry As SerializationEntry In info
                Select Case entry.Name
                    Case "Checked"
                        Me._serialized.isChecked = CBool(Utils.DeserializeProperty(entry, GetType(Boolean), False))
                    Case "OptionSetKey"
                        Me._serialized.optionSetKey = CStr(Utils.DeserializeProperty(entry, GetType(String), String.Empty))
                    Case "MenuDisplayStyle"
                        Me._serialized.menuDisplayStyle = CType(Utils.DeserializeProperty(entry, GetType(StateButtonMenuDisplayStyle), StateButtonMenuDisplayStyle.DisplayToolImage), StateButtonMenuDisplayStyle)
                End Select
            Next
        End Sub

        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
            If Me.IsRootTool Then
                If Me.Checked Then Utils.SerializeProperty(info, "Checked", True)
                If Me.OptionSetKey.Length > 0 Then Utils.SerializeProperty(info, "OptionSetKey", Me.OptionSetKey)
                If Me.MenuDisplayStyle <> StateButtonMenuDisplayStyle.DisplayToolImage Then Utils.SerializeProperty(info, "MenuDisplayStyle", Me.MenuDisplayStyle)
            End If
        End Sub

        Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            Me.GetObjectData(info, context)
        End Sub

        Protected Overrides ReadOnly Property ExtraSharedPropsCount() As Integer
            Get
                Return MyBase.ExtraSharedPropsCount + 1
            End Get
        End Property

        Private ReadOnly Property ExtraSharedProps() As StateButtonToolExtraSharedProps
            Get
                Dim props As StateButtonToolExtraSharedProps = TryCast(Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount), StateButtonToolExtraSharedProps)
                If props Is Nothing Then
                    props = If(Me._serialized, New StateButtonToolExtraSharedProps())
                    Me._serialized = Nothing
                    Me.SetExtraSharedProps(props, MyBase.ExtraSharedPropsCount)
                End If
                Return props
            End Get
        End Property

        Protected Friend Overrides Sub InitializeFrom(ByVal sourceTool As ToolBase, ByVal cloneNewInstance As Boolean)
            MyBase.InitializeFrom(sourceTool, cloneNewInstance)
            Dim source As StateButtonTool = TryCast(sourceTool, StateButtonTool)
            If source IsNot Nothing AndAlso Not cloneNewInstance Then
                Me.ExtraSharedProps.isChecked = source.Checked
                Me.ExtraSharedProps.optionSetKey = source.OptionSetKey
                Me.ExtraSharedProps.menuDisplayStyle = source.MenuDisplayStyle
            End If
        End Sub

        ''' <summary>True when the button is down. In an option set, checking it unchecks the others.</summary>
        <DefaultValue(False)> _
        Public Property Checked() As Boolean
            Get
                Return Me.ExtraSharedProps.isChecked
            End Get
            Set(ByVal value As Boolean)
                If value = Me.Checked Then Return
                If Not value Then
                    Dim optionSet As OptionSet = Me.OptionSet
                    If optionSet IsNot Nothing AndAlso Not optionSet.AllowAllUp Then Return
                End If
                Me.ExtraSharedProps.isChecked = value
                Dim root As ToolBase = Me.SharedProps.RootTool
                If root Is Nothing Then root = Me
                root.CallNotifyPropChange(PropertyIds.Checked)
            End Set
        End Property

        ''' <summary>Sets the state with no notification (an option set unchecking the others).</summary>
        Friend Property CheckedInternal() As Boolean
            Get
                Return Me.ExtraSharedProps.isChecked
            End Get
            Set(ByVal value As Boolean)
                Me.ExtraSharedProps.isChecked = value
                Me.DirtyOwnerElements()
            End Set
        End Property

        ''' <summary>The key of the option set the button belongs to (empty: none).</summary>
        <DefaultValue("")> _
        Public Property OptionSetKey() As String
            Get
                Return Me.ExtraSharedProps.optionSetKey
            End Get
            Set(ByVal value As String)
                Me.ExtraSharedProps.optionSetKey = If(value, String.Empty)
                Me.CallNotifyPropChange(PropertyIds.OptionSetKey)
            End Set
        End Property

        ''' <summary>The option set the button belongs to.</summary>
        <Browsable(False)> _
        Public ReadOnly Property OptionSet() As OptionSet
            Get
                Dim manager As UltraToolbarsManager = Me.ToolbarsManager
                If manager Is Nothing OrElse Me.OptionSetKey.Length = 0 OrElse Not manager.OptionSets.Exists(Me.OptionSetKey) Then Return Nothing
                Return manager.OptionSets(Me.OptionSetKey)
            End Get
        End Property

        <DefaultValue(StateButtonMenuDisplayStyle.DisplayToolImage)> _
        Public Property MenuDisplayStyle() As StateButtonMenuDisplayStyle
            Get
                Return Me.ExtraSharedProps.menuDisplayStyle
            End Get
            Set(ByVal value As StateButtonMenuDisplayStyle)
                Me.ExtraSharedProps.menuDisplayStyle = value
                Me.CallNotifyPropChange(PropertyIds.MenuDisplayStyle)
            End Set
        End Property

        ''' <summary>A click toggles the state (in an option set: checks this one), then raises ToolClick.</summary>
        Protected Friend Overrides Sub OnToolClick()
            Me.Checked = Not Me.Checked
            MyBase.OnToolClick()
        End Sub

        Protected Friend Overrides ReadOnly Property IsPressed() As Boolean
            Get
                Return Me.Checked
            End Get
        End Property

        Protected Overrides ReadOnly Property DefaultAccessibleRole() As AccessibleRole
            Get
                Return AccessibleRole.CheckButton
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property AccessibleState() As AccessibleStates
            Get
                Dim state As AccessibleStates = MyBase.AccessibleState
                If Me.Checked Then state = state Or AccessibleStates.Checked
                Return state
            End Get
        End Property

    End Class

End Namespace
