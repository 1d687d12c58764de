' Holds the display and editing settings that an explorer bar, a group or an item can carry, each
' stored as a tri-state DefaultableBoolean, an integer or an enum whose default value means "not
' set here". Values arrive through the property setters, the deserialization constructor or
' InitializeFrom. Every setter raises NotifyPropChange only when the value really changes.
' GetObjectData and the ShouldSerialize/Reset methods use the same defaults, so only non-default
' values are written or reported. The owner object decides which explorer bar the settings resolve
' against, which in turn governs how a deserialized editor control name is turned back into a live
' control.
Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Resources
Imports System.Runtime.Serialization
Imports System.Windows.Forms

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinExplorerBar

#Region "UltraExplorerBarSettingsBase"

    Public MustInherit Class UltraExplorerBarSettingsBase
        Inherits SubObjectBase
        
#Region "Constants"

        ''' <summary>
        ''' Default for MaxLines: ShouldSerializeMaxLines compares against it, ResetMaxLines
        ''' restores it, and _maxLines starts with it, so a value equal to it is never written out.
        ''' </summary>
        Friend Const defaultMaxLines As Integer = 0

#End Region

#Region "Member Variables"

        ''' <summary>
        ''' May be an UltraExplorerBar, an UltraExplorerBarGroup or an UltraExplorerBarItem;
        ''' ExplorerBar walks from it to the owning bar, and any other type or Nothing yields no
        ''' bar.
        ''' </summary>
        Private _owner As Object = Nothing
        Private _allowEdit As DefaultableBoolean = DefaultableBoolean.Default 
        Private embeddableEditor As EmbeddableEditorBase = Nothing
        Private _editorControl As Control = Nothing
        ''' <summary>
        ''' Pending control name read during deserialization; the EditorControl getter resolves it
        ''' once against the bar's form, and the EditorControl setter discards it.
        ''' </summary>
        Private editorControlName As String = Nothing
        Private _hotTracking As DefaultableBoolean = DefaultableBoolean.Default 
        Private _maxLines As Integer = defaultMaxLines
        Private _showToolTips As DefaultableBoolean = DefaultableBoolean.Default 
        Private _useMnemonics As DefaultableBoolean = DefaultableBoolean.Default 
        Private _showInkButton As ShowInkButton = Win.ShowInkButton.Default

#End Region 'Member Variables

#Region "Constructor"

        ''' <summary>
        ''' The owner can be replaced later through Initialize, which the deserialization path
        ''' depends on because that constructor never sets it.
        ''' </summary>
        Friend Sub New(ByVal owner As Object)
            Me._owner = owner
        End Sub

        ''' <summary>
        ''' Reads entries by name and ignores any name it does not know; a property with no entry
        ''' keeps its field initializer value, so a stream written with only non-default values
        ''' restores exactly. The owner stays Nothing here, so ExplorerBar returns Nothing and
        ''' EditorControl cannot resolve the stored name until Initialize supplies an owner.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            Dim entry As SerializationEntry

            For Each entry In info
                Select Case entry.Name
                    Case "AllowEdit"
                        Me._allowEdit = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._allowEdit), DefaultableBoolean)
                        Exit Select

                    Case "HotTracking"
                        Me._hotTracking = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._hotTracking), DefaultableBoolean)
                        Exit Select

                    Case "MaxLines"
                        Me._maxLines = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me._maxLines), Integer)
                        Exit Select

                    Case "ShowToolTips"
                        Me._showToolTips = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._showToolTips), DefaultableBoolean)
                        Exit Select

                    Case TagSerializationName
                        Me.DeserializeTag(entry)
                        Exit Select

                    Case "UseMnemonics"
                        Me._useMnemonics = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._useMnemonics), DefaultableBoolean)
                        Exit Select

                    Case "EditorControlName"
                        ' Only the name is kept here because the control itself is not part of the
                        ' stream; it is looked up lazily in the EditorControl getter.
                        editorControlName = DirectCast(Utils.DeserializeProperty(entry, GetType(String), editorControlName), String)
                    Case "ShowInkButton"
                        Me._showInkButton = DirectCast(Utils.DeserializeProperty(entry, GetType(ShowInkButton), Me._showInkButton), ShowInkButton)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Each property is written only when its ShouldSerialize method reports a non-default
        ''' value, which pairs with the deserialization constructor falling back to defaults for
        ''' absent entries.
        ''' </summary>
        Protected Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            If Me.ShouldSerializeAllowEdit() Then
                Utils.SerializeProperty(info, "AllowEdit", _allowEdit)
            End If

            If Me.ShouldSerializeHotTracking() Then
                Utils.SerializeProperty(info, "HotTracking", _hotTracking)
            End If

            If Me.ShouldSerializeMaxLines() Then
                Utils.SerializeProperty(info, "MaxLines", _maxLines)
            End If

            If Me.ShouldSerializeShowToolTips() Then
                Utils.SerializeProperty(info, "ShowToolTips", _showToolTips)
            End If

            If Me.ShouldSerializeShowInkButton Then
                Utils.SerializeProperty(info, "ShowInkButton", Me._showInkButton)
            End If

            ' A resolved control is saved by its Name; if it was never resolved, the still-pending
            ' name from an earlier deserialization is written again so it is not lost in a round
            ' trip.
            If Me.ShouldSerializeEditorControl() Then

                Utils.SerializeProperty(info, "EditorControlName", Me.EditorControl.Name)

            ElseIf editorControlName IsNot Nothing AndAlso editorControlName.Length > 0 Then
                Utils.SerializeProperty(info, "EditorControlName", editorControlName)
            End If

            Me.SerializeTag(info)

            If Me.ShouldSerializeUseMnemonics() Then
                Utils.SerializeProperty(info, "UseMnemonics", _useMnemonics)
            End If

        End Sub

#End Region ' Constructor

#Region "Properties"

        ' AllowEdit
        '
        Public Property AllowEdit() As DefaultableBoolean
            Get
                Return Me._allowEdit
            End Get
            Set(ByVal Value As DefaultableBoolean)
                ' Comparing first means that assigning the current value, as the Reset methods may
                ' do, raises no change notification.
                If (Value <> Me._allowEdit) Then
                    Me._allowEdit = Value
                    Me.NotifyPropChange(PropertyIds.AllowEdit)
                End If
            End Set
        End Property

        ' ExplorerBar
        '
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property ExplorerBar() As UltraExplorerBar
            Get
                ' Resolves the bar through the owner: directly, through a group's bar, or through
                ' an item's group. An item that has no group, or an owner of any other type, gives
                ' Nothing.
                Dim exbGroup As UltraExplorerBarGroup

                If TypeOf Me._owner Is UltraExplorerBar Then
                    Return CType(Me._owner, UltraExplorerBar)
                ElseIf TypeOf Me._owner Is UltraExplorerBarGroup Then
                    exbGroup = CType(Me._owner, UltraExplorerBarGroup)
                    Return exbGroup.ExplorerBar

                ElseIf TypeOf Me._owner Is UltraExplorerBarItem Then
                    Dim exbItem As UltraExplorerBarItem = CType(Me._owner, UltraExplorerBarItem)

                    If Not exbItem.Group Is Nothing Then
                        Return exbItem.Group.ExplorerBar
                    End If

                End If

                Return Nothing
            End Get
        End Property

        ' Editor
        '
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Editor() As EmbeddableEditorBase
            Get
                Return Me.embeddableEditor
            End Get
            Set(ByVal Value As EmbeddableEditorBase)
                If value IsNot embeddableEditor Then
                    Me.embeddableEditor = Value
                    Me.NotifyPropChange( PropertyIds.Editor )
                End If
            End Set
        End Property

        ' EditorControl
        '
        <TypeConverter(GetType(EmbeddableEditorBase.EmbeddableEditorControlConverter))> _
        Public Property EditorControl() As Control
            Get
                ' The lookup runs only when no control is set, a name is pending and the bar
                ' exists and is neither initializing nor being disposed; otherwise the getter
                ' simply returns the field, which may be Nothing.
                If Me._editorControl Is Nothing AndAlso Not Me.editorControlName Is Nothing AndAlso _
                    (Not Me.ExplorerBar Is Nothing AndAlso Not Me.ExplorerBar.IsInitializing AndAlso Not Me.ExplorerBar.Disposing AndAlso Not Me.ExplorerBar.IsDisposed) Then

                    Try
                        Dim permissionWindow As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)
                        ' The UI permission is asserted before searching the form's control tree;
                        ' if a SecurityException is raised the Catch leaves the name in place, so
                        ' a later get tries again.
                        permissionWindow.Assert()
                        Dim potentialEditorControl As Control = Utilities.FindContainedControlByName(Me.ExplorerBar.FindForm(), Me.editorControlName)

                        If TypeOf potentialEditorControl Is IProvidesEmbeddableEditor Then
                            Me._editorControl = potentialEditorControl
                        End If

                        ' Cleared after any completed search, whether or not a matching
                        ' IProvidesEmbeddableEditor was found, so a name that fails to match is
                        ' looked up only once and then dropped.
                        Me.editorControlName = Nothing
                    Catch ex As System.Security.SecurityException
                    End Try
                End If

                Return Me._editorControl
            End Get
            Set(ByVal Value As Control)
                If value IsNot _editorControl Then
                    ' Nothing is accepted and clears the control; any non-null control must
                    ' implement IProvidesEmbeddableEditor, otherwise ArgumentException is thrown
                    ' and no state changes.
                    If value IsNot Nothing AndAlso Not TypeOf value Is IProvidesEmbeddableEditor Then
                        Throw New ArgumentException(SR.GetString("LER_Exception_EditorControl", value.Name))
                    End If

                    Me._editorControl = Value
                    ' We should null out the name member var whenever
                    ' the user sets the EditorControl prop
                    '
                    Me.editorControlName = Nothing

                    Me.NotifyPropChange( PropertyIds.EditorControl )
                End If
            End Set
        End Property

        ' ForceSerialization
        '
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), Browsable(False), EditorBrowsable(EditorBrowsableState.Never), DefaultValue(False)> _
        Public Property ForceSerialization() As Boolean
            Get
                ' Returns True only in design mode when this object is the bar's GroupSettings or
                ' ItemSettings, the bar carries an Inherited InheritanceAttribute, and no other
                ' setting differs from its default. Because the property is designer-visible with
                ' DefaultValue(False), a True value makes the designer write it even when all real
                ' settings are defaults; the setter ignores its value.
                If Not Me.ExplorerBar Is Nothing AndAlso Me.ExplorerBar.IsDesignMode Then

                    If Me Is Me.ExplorerBar.GroupSettings OrElse Me Is Me.ExplorerBar.ItemSettings Then
                        Dim exbInheritanceAtt As InheritanceAttribute = Utilities.GetInheritanceAttribute(Me.ExplorerBar)

                        If Not exbInheritanceAtt Is Nothing AndAlso exbInheritanceAtt.InheritanceLevel = InheritanceLevel.Inherited Then
                            Return Not Me.ShouldSerialize()
                        End If
                    End If

                End If

                Return False
            End Get

            Set
                ' do nothing
                '
            End Set
        End Property

        ' HotTracking
        '
        Public Property HotTracking() As DefaultableBoolean
            Get
                Return Me._hotTracking
            End Get
            Set(ByVal Value As DefaultableBoolean)
                If (Value <> Me._hotTracking) Then
                    Me._hotTracking = Value
                    Me.NotifyPropChange(PropertyIds.HotTracking)
                End If
            End Set
        End Property

        ' MaxLines
        '
        Public Property MaxLines() As Integer
            Get
                Return Me._maxLines
            End Get
            Set(ByVal Value As Integer)
                If (Value <> Me._maxLines) Then
                    Me._maxLines = Value
                    Me.NotifyPropChange(PropertyIds.MaxLines)
                End If
            End Set
        End Property

        ' ShowToolTips
        '
        Public Property ShowToolTips() As DefaultableBoolean
            Get
                Return Me._showToolTips
            End Get
            Set(ByVal Value As DefaultableBoolean)
                If (Value <> Me._showToolTips) Then
                    Me._showToolTips = Value
                    Me.NotifyPropChange(PropertyIds.ShowToolTips)
                End If
            End Set
        End Property

        ' UseMnemonics
        '
        Public Property UseMnemonics() As DefaultableBoolean
            Get
                Return Me._useMnemonics
            End Get
            Set(ByVal Value As DefaultableBoolean)
                If (Value <> Me._useMnemonics) Then
                    Me._useMnemonics = Value
                    Me.NotifyPropChange(PropertyIds.UseMnemonics)
                End If
            End Set
        End Property

        ' ShowInkButton
        '
        Public Property ShowInkButton() As ShowInkButton
            Get
                Return Me._showInkButton
            End Get
            Set(ByVal value As ShowInkButton)
                If (value <> Me._showInkButton) Then
                    Me._showInkButton = value
                    Me.NotifyPropChange(PropertyIds.ShowInkButton)
                End If
            End Set
        End Property

#End Region ' Properties

#Region "Methods"

        ''' <summary>
        ''' True when any single property differs from its default, including the tag from the base
        ''' class; the Editor and EditorControl checks count any non-null reference as non-default.
        ''' </summary>
        Public Overridable Function ShouldSerialize() As Boolean
            Return Me.ShouldSerializeAllowEdit OrElse Me.ShouldSerializeEditor OrElse _
                Me.ShouldSerializeEditorControl OrElse Me.ShouldSerializeHotTracking OrElse _
                Me.ShouldSerializeMaxLines OrElse Me.ShouldSerializeShowToolTips OrElse _
                Me.ShouldSerializeTag OrElse Me.ShouldSerializeUseMnemonics OrElse _
                Me.ShouldSerializeShowInkButton
        End Function

        Public Function ShouldSerializeAllowEdit() As Boolean
            Return Me._allowEdit <> DefaultableBoolean.Default
        End Function

        Public Function ShouldSerializeEditor() As Boolean
            Return Me.embeddableEditor IsNot Nothing
        End Function

        Public Function ShouldSerializeEditorControl() As Boolean
            Return Me._editorControl IsNot Nothing
        End Function

        Public Function ShouldSerializeHotTracking() As Boolean
            Return Me._hotTracking <> DefaultableBoolean.Default
        End Function

        Public Function ShouldSerializeMaxLines() As Boolean
            Return Me._maxLines <> defaultMaxLines
        End Function

        Public Function ShouldSerializeShowToolTips() As Boolean
            Return Me._showToolTips <> DefaultableBoolean.Default
        End Function

        Public Function ShouldSerializeUseMnemonics() As Boolean
            Return Me._useMnemonics <> DefaultableBoolean.Default
        End Function

        Public Function ShouldSerializeShowInkButton() As Boolean
            Return Me._showInkButton <> Win.ShowInkButton.Default
        End Function

        ''' <summary>
        ''' Resets go through the public setters, so each property that actually changes raises its
        ''' own notification and unchanged ones stay silent.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Always)> _
        Public Overridable Sub Reset()
            Me.ResetAllowEdit()
            Me.ResetEditor()
            Me.ResetEditorControl()
            Me.ResetHotTracking()
            Me.ResetMaxLines()
            Me.ResetShowToolTips()
            Me.ResetTag()
            Me.ResetUseMnemonics()
            Me.ResetShowInkButton()
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAllowEdit()
            Me.AllowEdit = DefaultableBoolean.Default
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetEditor()
            Me.Editor = Nothing
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetEditorControl()
            Me.EditorControl = Nothing
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetHotTracking()
            Me.HotTracking = DefaultableBoolean.Default
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMaxLines()
            Me.MaxLines = defaultMaxLines
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetShowToolTips()
            Me.ShowToolTips = DefaultableBoolean.Default
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetUseMnemonics()
            Me.UseMnemonics = DefaultableBoolean.Default
        End Sub


        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetShowInkButton()
            Me.ShowInkButton = Win.ShowInkButton.Default
        End Sub

        ''' <summary>
        ''' Rebinds the settings to a bar, group or item after construction, notably after
        ''' deserialization, which changes what ExplorerBar and the EditorControl lookup resolve
        ''' against.
        ''' </summary>
        Protected Friend Overridable Sub Initialize(ByVal owner As Object)
            Me._owner = owner
        End Sub

        ''' <summary>
        ''' Copies the fields directly rather than through the setters, so no change notifications
        ''' are raised; the owner, tag and any pending control name of this instance are left as
        ''' they were. The editor and editor control are copied as references, so both settings
        ''' objects then point to the same instances.
        ''' </summary>
        Protected Friend Overridable Sub InitializeFrom(ByVal sourceSettingsBase As UltraExplorerBarSettingsBase)
            Me._allowEdit = sourceSettingsBase._allowEdit
            Me.embeddableEditor = sourceSettingsBase.embeddableEditor
            Me._editorControl = sourceSettingsBase._editorControl
            Me._hotTracking = sourceSettingsBase._hotTracking
            Me._maxLines = sourceSettingsBase._maxLines
            Me._showToolTips = sourceSettingsBase._showToolTips
            Me._useMnemonics = sourceSettingsBase._useMnemonics
            Me._showInkButton = sourceSettingsBase._showInkButton
        End Sub

#End Region ' Methods

#Region "Internal Properties"

        ''' <summary>
        ''' Exposes the raw owner passed to the constructor or to Initialize; callers must test its
        ''' type, since it can be a bar, a group, an item or Nothing.
        ''' </summary>
        Protected Friend ReadOnly Property Owner() As Object
            Get
                Return Me._owner
            End Get
        End Property

#End Region ' Internal Properties
    End Class

#End Region ' UltraExplorerBarSettingsBase

End Namespace
