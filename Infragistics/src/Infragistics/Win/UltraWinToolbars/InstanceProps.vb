' Holds the properties a single tool instance carries on its own: group start, recently used,
' spring and visibility, on top of ToolPropsBase. Each setter ignores an unchanged value, calls
' VerifyCanBeModified, stores the new value and reports it through NotifyPropChange. The
' ShouldSerialize and Reset pairs let the designer and Reset act only on values that differ from
' their defaults. Clone and InitializeFrom copy this state into another tool's props. The
' ISerializable constructor and GetObjectData read and write only the non-default values, under
' matching names.
Imports System.ComponentModel.Design.Serialization
Imports System.CodeDom
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Infragistics.Shared.Serialization

Namespace Infragistics.Win.UltraWinToolbars

#Region "InstanceProps Class"
    <Serializable(), TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    Partial Public NotInheritable Class InstanceProps
        Inherits ToolPropsBase
        Implements ISerializable

        ''' <summary>
        ''' Binds the props to their owning tool, which Tool and ToolbarsManager read.
        ''' </summary>
        Friend Sub New(ByVal tool As ToolBase)
            Me._tool = tool
        End Sub

        ''' <summary>
        ''' Stays Nothing after deserialization until Initialize sets it.
        ''' </summary>
        Private _tool As ToolBase = Nothing

        ''' <summary>
        ''' These initializers are the defaults that the ShouldSerialize and Reset members compare
        ''' against: RecentlyUsed True, IsFirstInGroup False, Spring and Visible Default.
        ''' </summary>
        Private _recentlyUsed As Boolean = True
        Private _isFirstInGroup As Boolean = False
        Private _visible As DefaultableBoolean = DefaultableBoolean.Default

        ''' <summary>
        ''' _tool is set first, so Tool already returns the new tool while MyBase.Initialize runs.
        ''' </summary>
        Protected Friend Overrides Sub Initialize(ByVal tool As ToolBase)
            Me._tool = tool

            MyBase.Initialize(tool)
        End Sub

#Region "IsFirstInGroup"

        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_InstanceProps_P_IsFirstInGroup")> _
        Public Property IsFirstInGroup() As Boolean
            Get
                Return Me._isFirstInGroup
            End Get
            Set(ByVal Value As Boolean)
                ' Assigning the current value does nothing, so VerifyCanBeModified and the
                ' notification run only on a real change.
                If Value <> Me._isFirstInGroup Then
                    VerifyCanBeModified()
                    Me._isFirstInGroup = Value
                    NotifyPropChange(PropertyIds.IsFirstInGroup)
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetIsFirstInGroup()
            ' Goes through the setter, so a reset that changes the value is checked and notified
            ' like any other assignment.
            Me.IsFirstInGroup = False
        End Sub

#End Region 'IsFirstInGroup

#Region "RecentlyUsed"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_InstanceProps_P_RecentlyUsed")> _
        Public Property RecentlyUsed() As Boolean
            Get
                Return Me._recentlyUsed
            End Get
            Set(ByVal Value As Boolean)
                If Value <> Me._recentlyUsed Then
                    VerifyCanBeModified()
                    Me._recentlyUsed = Value
                    NotifyPropChange(PropertyIds.RecentlyUsed)
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function ShouldSerializeRecentlyUsed() As Boolean
            ' Must match the field's initializer: with RecentlyUsed False this returns True and
            ' the value is written; with True nothing is written.
            Dim defValue As Boolean = True
            Return Me._recentlyUsed <> defValue
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetRecentlyUsed()
            Me.RecentlyUsed = True
        End Sub

#End Region 'RecentlyUsed

#Region "Spring"

        Private _spring As DefaultableBoolean = DefaultableBoolean.Default
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_InstanceProps_P_Spring")> _
        Public Property Spring() As DefaultableBoolean
            Get
                Return Me._spring
            End Get
            Set(ByVal Value As DefaultableBoolean)
                If Value <> Me._spring Then
                    ' The modify check comes before the enum check, so an undefined value on props
                    ' that cannot be modified fails in VerifyCanBeModified first.
                    Me.VerifyCanBeModified()

                    ' Rejects integers cast to DefaultableBoolean that match no member.
                    If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_9"))
                    End If

                    Me._spring = Value
                    Me.NotifyPropChange(PropertyIds.Spring)
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function ShouldSerializeSpring() As Boolean
            ' Only True and False are written; Default is the baseline that needs no storage.
            Return Me.Spring <> DefaultableBoolean.Default
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetSpring()
            Me.Spring = DefaultableBoolean.Default
        End Sub

#End Region 'Spring

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Protected Friend Overrides ReadOnly Property Tool() As ToolBase
            Get
                Return Me._tool
            End Get
        End Property

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_InstanceProps_P_Visible")> _
        Public Property Visible() As DefaultableBoolean
            Get
                Return Me._visible
            End Get
            Set(ByVal value As DefaultableBoolean)
                If value <> Me._visible Then

                    Me.VerifyCanBeModified()

                    If Not System.Enum.IsDefined(GetType(DefaultableBoolean), value) Then
                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_10"))
                    End If

                    Me._visible = value
                    Me.NotifyPropChange(PropertyIds.Visible)
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function ShouldSerializeVisible() As Boolean
            Return Me.Visible <> DefaultableBoolean.Default
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetVisible()
            Me.Visible = DefaultableBoolean.Default
        End Sub

        ''' <summary>
        ''' Returns Nothing while no owning tool is set, as right after deserialization.
        ''' </summary>
        Protected Friend Overrides ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
                If Not Me._tool Is Nothing Then
                    Return Me._tool.ToolbarsManager
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Each Reset method goes through its setter, so only properties that actually change run
        ''' VerifyCanBeModified and raise a notification.
        ''' </summary>
        Public Overrides Sub Reset()
            MyBase.Reset()

            Me.ResetIsFirstInGroup()
            Me.ResetRecentlyUsed()
            Me.ResetSpring()
            Me.ResetVisible()
        End Sub

        ''' <summary>
        ''' The copy belongs to owningTool, not to this instance's tool.
        ''' </summary>
        Friend Function Clone(ByVal owningTool As ToolBase) As InstanceProps
            Dim instProps As New InstanceProps(owningTool)
            instProps.InitializeFrom(Me)
            Return instProps
        End Function

        ''' <summary>
        ''' Fields are assigned directly and bypass the setters, so copying raises no change
        ''' notifications and skips the modify check.
        ''' </summary>
        Friend Sub InitializeFrom(ByVal sourceProps As InstanceProps)
            MyBase.InitializeFrom(sourceProps)

            Me._isFirstInGroup = sourceProps._isFirstInGroup
            Me._recentlyUsed = sourceProps.RecentlyUsed
            Me._spring = sourceProps.Spring
            Me._visible = sourceProps.Visible
        End Sub

        ''' <summary>
        ''' True if the base state or any of the four properties differs from its default.
        ''' </summary>
        Protected Friend Overrides Function ShouldSerialize() As Boolean
            Return MyBase.ShouldSerialize() OrElse Me.ShouldSerializeIsFirstInGroup() OrElse _
                Me.ShouldSerializeRecentlyUsed() OrElse Me.ShouldSerializeSpring() OrElse _
                Me.ShouldSerializeVisible()
        End Function

        ''' <summary>
        ''' Entries with other names are left to the base constructor. A property missing from the
        ''' stream keeps its initializer value, since only matching entries assign a field.
        ''' </summary>
        Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)

            For Each entry As SerializationEntry In info
                Select Case entry.Name
                    Case "IsFirstInGroup"
                        Me._isFirstInGroup = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me._isFirstInGroup), Boolean)

                    Case "RecentlyUsed"
                        Me._recentlyUsed = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me._recentlyUsed), Boolean)

                    Case "Spring"
                        Me._spring = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._spring), DefaultableBoolean)

                    Case "Visible"
                        Me._visible = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._visible), DefaultableBoolean)
                End Select
            Next entry
        End Sub

        Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
            ' Writes the base state first, then each property only when it differs from its
            ' default, under the same names the constructor matches.
            MyBase.GetObjectData(info, context)

            If Me.ShouldSerializeIsFirstInGroup Then
                Utils.SerializeProperty(info, "IsFirstInGroup", Me.IsFirstInGroup)
            End If

            If Me.ShouldSerializeRecentlyUsed Then
                Utils.SerializeProperty(info, "RecentlyUsed", Me.RecentlyUsed)
            End If

            If Me.ShouldSerializeSpring Then
                Utils.SerializeProperty(info, "Spring", Me.Spring)
            End If

            If Me.ShouldSerializeVisible Then
                Utils.SerializeProperty(info, "Visible", Me.Visible)
            End If
        End Sub

    End Class

#End Region ' InstanceProps Class

End Namespace
