' Stand-in for the control vendor's ToolBase (Infragistics.Win.UltraWinToolbars), the base of every toolbar tool,
' which is not in the code base. Written from the tools, collections and manager in UltraWinToolbars: a tool has
' a key, props shared by all instances of the tool (SharedProps, kept by the root tool in the manager's Tools) and
' props of its own instance (InstanceProps), and sits in one tools collection (the manager's, a toolbar's, a menu's).
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

Namespace Infragistics.Win.UltraWinToolbars

    <Serializable()> _
    Public MustInherit Class ToolBase
        Inherits KeyedSubObjectBase
        Implements ISerializable

        Public Enum AppearanceResolutionPhase
            Base
            Tool
            ToolOwner
            CoreAppearanceFromTool
            HotTrack
            Pressed
        End Enum

        Friend Const DEFAULT_BORDER_WIDTH As Integer = 1
        Friend Const DEFAULT_IMAGE_PADDING As Integer = 3
        Friend Const DEFAULT_TEXT_PADDING As Integer = 4
        Friend Const DEFAULT_MIN_TOOL_WIDTH As Integer = 10
        Friend Const DEFAULT_TOOL_HEIGHT As Integer = 22
        Friend Const DEFAULT_TOOL_WIDTH As Integer = 23

        Private _sharedProps As SharedProps
        Private _instanceProps As InstanceProps
        Private _parentCollection As ToolsCollectionBase
        Private _underlyingTool As ToolBase
        Private _attachedParentTool As ToolBase
        Private _uiElement As UIElement
        Private _isMdiMergeTool As Boolean
        Private _isHiddenByMdiMerge As Boolean
        Private _bumpedFromToolbar As Boolean
        Private _springWidth As Integer
        Private _clickCount As Integer
        Private _textBeforeEdit As String
        Private _inherited As Boolean
        Private _customizedCaption As String
        Private _customizedDisplayStyle As ToolDisplayStyle = ToolDisplayStyle.Default
        Private _customizedImage As Image
        Private _customizedIsFirstInGroup As DefaultableBoolean = DefaultableBoolean.Default
        Private _customizedRecentlyUsed As DefaultableBoolean = DefaultableBoolean.Default
        Private _customizedVisible As DefaultableBoolean = DefaultableBoolean.Default
        Private _accessibilityObject As AccessibleObject
        Private _toolTip As System.Windows.Forms.ToolTip
        Private _events As EventHandlerList

        Protected Sub New(ByVal key As String)
            MyBase.New(key)
            Me._sharedProps = New SharedProps()
            Me._sharedProps.InternalSetRootTool(Me)
            Me._instanceProps = New InstanceProps(Me)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New()
            For Each entry As SerializationEntry In info
                Select Case entry.Name
                    Case "Key"
                        Me.Key = CStr(Utils.DeserializeProperty(entry, GetType(String), Nothing))
                    Case "SharedProps"
                        Me._sharedProps = DirectCast(Utils.DeserializeProperty(entry, GetType(SharedProps), Nothing), SharedProps)
                    Case "InstanceProps"
                        Me._instanceProps = DirectCast(Utils.DeserializeProperty(entry, GetType(InstanceProps), Nothing), InstanceProps)
                    Case "Tag"
                        Me.DeserializeTag(entry)
                End Select
            Next
            If Me._sharedProps Is Nothing Then Me._sharedProps = New SharedProps()
            Me._sharedProps.InternalSetRootTool(Me)
            If Me._instanceProps Is Nothing Then Me._instanceProps = New InstanceProps(Me)
            Me._instanceProps.Initialize(Me)
        End Sub

        Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            Utils.SerializeProperty(info, "Key", Me.Key)
            If Me.IsRootTool Then Utils.SerializeProperty(info, "SharedProps", Me.SharedProps)
            If Me._instanceProps IsNot Nothing AndAlso Me._instanceProps.ShouldSerialize() Then Utils.SerializeProperty(info, "InstanceProps", Me._instanceProps)
            Me.SerializeTag(info)
        End Sub

        Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            Me.GetObjectData(info, context)
        End Sub

#Region "Props"

        ''' <summary>The settings every instance of the tool shares.</summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property SharedProps() As SharedProps
            Get
                Return Me._sharedProps
            End Get
        End Property

        ''' <summary>The settings of this instance of the tool.</summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property InstanceProps() As InstanceProps
            Get
                If Me._instanceProps Is Nothing Then Me._instanceProps = New InstanceProps(Me)
                Return Me._instanceProps
            End Get
        End Property

        Friend ReadOnly Property HasInstanceProps() As Boolean
            Get
                Return Me._instanceProps IsNot Nothing
            End Get
        End Property

        Friend Sub InternalSetSharedProps(ByVal sharedProps As SharedProps)
            Me._sharedProps = sharedProps
        End Sub

        Friend Sub InternalSetInstanceProps(ByVal instanceProps As InstanceProps)
            Me._instanceProps = instanceProps.Clone(Me)
        End Sub

        ''' <summary>True for the tool in the manager's Tools collection that holds the shared props.</summary>
        Public ReadOnly Property IsRootTool() As Boolean
            Get
                Return Me._sharedProps IsNot Nothing AndAlso Me._sharedProps.RootTool Is Me
            End Get
        End Property

        Friend Function GetExtraSharedProps(ByVal index As Integer) As Object
            Return Me.SharedProps.GetExtraSharedProps(index, Me.ExtraSharedPropsCount)
        End Function

        Friend Sub SetExtraSharedProps(ByVal extraSharedProps As Object, ByVal index As Integer)
            Me.SharedProps.SetExtraSharedProps(extraSharedProps, index, Me.ExtraSharedPropsCount)
        End Sub

        ''' <summary>How many slots of extra shared props the tool type and its bases use.</summary>
        Protected Overridable ReadOnly Property ExtraSharedPropsCount() As Integer
            Get
                Return 0
            End Get
        End Property

#End Region

#Region "Owner"

        Friend ReadOnly Property ParentCollection() As ToolsCollectionBase
            Get
                Return Me._parentCollection
            End Get
        End Property

        Friend Sub InternalSetParentCollection(ByVal collection As ToolsCollectionBase)
            Me._parentCollection = collection
        End Sub

        ''' <summary>Joins the collection: an instance takes the shared props of the manager's tool with its key.</summary>
        Protected Friend Overridable Sub Initialize(ByVal parentCollection As ToolsCollectionBase)
            Me._parentCollection = parentCollection
            If TypeOf parentCollection Is RootToolsCollection OrElse TypeOf parentCollection Is MergedToolsCollection Then
                Me._sharedProps.InternalSetRootTool(Me)
            Else
                Dim manager As UltraToolbarsManager = parentCollection.ToolbarsManager
                If manager IsNot Nothing AndAlso Not Me.IsMdiMergeTool AndAlso manager.Tools.Exists(Me.Key) Then
                    Dim rootTool As ToolBase = manager.Tools(Me.Key)
                    If rootTool IsNot Me AndAlso rootTool.SharedProps IsNot Me._sharedProps Then
                        Me._sharedProps = rootTool.SharedProps
                    End If
                End If
            End If
            If Not Me._sharedProps.ToolInstances.Contains(Me) Then
                Me._sharedProps.ToolInstances.AddHelper(Me, False, -1)
            End If
            Me.InstanceProps.Initialize(Me)
        End Sub

        ''' <summary>Leaves the collection it was in.</summary>
        Friend Sub InternalDetach()
            If Me._sharedProps IsNot Nothing AndAlso Me._sharedProps.ToolInstances.Contains(Me) Then
                Me._sharedProps.ToolInstances.RemoveHelper(Me, False)
            End If
            Me._parentCollection = Nothing
            Me._uiElement = Nothing
        End Sub

        ''' <summary>The tool now belongs to collection (a special tool of a toolbar joins its tools this way).</summary>
        Protected Overrides Sub OnAddedToCollection(ByVal collection As Infragistics.Shared.KeyedSubObjectsCollectionBase)
            Dim tools As ToolsCollectionBase = TryCast(collection, ToolsCollectionBase)
            If tools IsNot Nothing Then Me._parentCollection = tools
        End Sub

        Protected Overrides Sub OnRemovedFromCollection(ByVal collection As Infragistics.Shared.KeyedSubObjectsCollectionBase)
            If collection Is Me._parentCollection Then Me._parentCollection = Nothing
        End Sub

        ''' <summary>The object whose collection holds the tool (the manager, a toolbar, a popup menu).</summary>
        Friend ReadOnly Property OwnerInternal() As Object
            Get
                If Me._parentCollection Is Nothing OrElse Me._parentCollection.Owner Is Nothing Then Return Nothing
                Return Me._parentCollection.Owner.Object
            End Get
        End Property

        Friend ReadOnly Property OwnerIsNull() As Boolean
            Get
                Return Me.OwnerInternal Is Nothing
            End Get
        End Property

        Friend ReadOnly Property OwnerIsToolbarInternal() As Boolean
            Get
                Return TypeOf Me.OwnerInternal Is UltraToolbar
            End Get
        End Property

        Friend ReadOnly Property OwningToolbarInternal() As UltraToolbar
            Get
                Return TryCast(Me.OwnerInternal, UltraToolbar)
            End Get
        End Property

        Friend ReadOnly Property OwnerIsMenuInternal() As Boolean
            Get
                Return TypeOf Me.OwnerInternal Is PopupMenuTool
            End Get
        End Property

        Friend ReadOnly Property OwningMenuInternal() As PopupMenuTool
            Get
                Return TryCast(Me.OwnerInternal, PopupMenuTool)
            End Get
        End Property

        Friend ReadOnly Property OwnerIsToolbarsManager() As Boolean
            Get
                Return TypeOf Me.OwnerInternal Is UltraToolbarsManager
            End Get
        End Property

        ''' <summary>True when the tool is an instance on a toolbar.</summary>
        <Browsable(False)> _
        Public ReadOnly Property OwnerIsToolbar() As Boolean
            Get
                Return Me.OwnerIsToolbarInternal
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OwningToolbar() As UltraToolbar
            Get
                Return Me.OwningToolbarInternal
            End Get
        End Property

        ''' <summary>True when the tool is an instance on a popup menu.</summary>
        <Browsable(False)> _
        Public ReadOnly Property OwnerIsMenu() As Boolean
            Get
                Return Me.OwnerIsMenuInternal
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OwningMenu() As PopupMenuTool
            Get
                Return Me.OwningMenuInternal
            End Get
        End Property

        ''' <summary>The toolbar or menu at the top of the chain of menus that holds the tool.</summary>
        Friend ReadOnly Property UltimateOwner() As Object
            Get
                Dim owner As Object = Me.OwnerInternal
                Dim menu As PopupMenuTool = TryCast(owner, PopupMenuTool)
                While menu IsNot Nothing AndAlso Not menu.OwnerIsNull
                    owner = menu.OwnerInternal
                    menu = TryCast(owner, PopupMenuTool)
                End While
                Return owner
            End Get
        End Property

        ''' <summary>The manager of the control that shows the tool.</summary>
        <Browsable(False)> _
        Public ReadOnly Property ToolbarsManagerInControl() As UltraToolbarsManager
            Get
                If Me._parentCollection IsNot Nothing AndAlso Me._parentCollection.ToolbarsManager IsNot Nothing Then
                    Return Me._parentCollection.ToolbarsManager
                End If
                If Me._sharedProps IsNot Nothing AndAlso Me._sharedProps.RootTool IsNot Nothing AndAlso Me._sharedProps.RootTool IsNot Me Then
                    Return Me._sharedProps.RootTool.ToolbarsManagerInControl
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>The manager the tool belongs to (for a merged tool, the MDI child's manager).</summary>
        <Browsable(False)> _
        Public ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
                If Me._underlyingTool IsNot Nothing Then Return Me._underlyingTool.ToolbarsManager
                Return Me.ToolbarsManagerInControl
            End Get
        End Property

#End Region

#Region "MDI merging"

        ''' <summary>The MDI child's tool a merged tool stands for (itself when not merged; Nothing
        ''' for a merge tool that is currently not connected to a child tool).</summary>
        <Browsable(False)> _
        Public ReadOnly Property UnderlyingTool() As ToolBase
            Get
                If Me._underlyingTool Is Nothing Then
                    If Me._isMdiMergeTool Then Return Nothing
                    Return Me
                End If
                Return Me._underlyingTool.UnderlyingTool
            End Get
        End Property

        ''' <summary>The popup part of the tool (the tool itself for a popup tool; Nothing for others).</summary>
        Friend Overridable ReadOnly Property PopupTool() As PopupToolBase
            Get
                Return TryCast(Me, PopupToolBase)
            End Get
        End Property

        Friend ReadOnly Property UnderlyingToolTypeID() As ToolTypeID
            Get
                Return New ToolTypeID(If(Me.UnderlyingTool, Me).GetType())
            End Get
        End Property

        Friend ReadOnly Property UnderlyingToolRaw() As ToolBase
            Get
                Return Me._underlyingTool
            End Get
        End Property

        Friend Sub InternalSetUnderlyingTool(ByVal tool As ToolBase)
            Me._underlyingTool = tool
            If tool IsNot Nothing Then Me._sharedProps = tool.SharedProps
        End Sub

        Friend Property IsMdiMergeTool() As Boolean
            Get
                Return Me._isMdiMergeTool
            End Get
            Set(ByVal value As Boolean)
                Me._isMdiMergeTool = value
            End Set
        End Property

        Friend Property IsHiddenByMdiMerge() As Boolean
            Get
                Return Me._isHiddenByMdiMerge
            End Get
            Set(ByVal value As Boolean)
                Me._isHiddenByMdiMerge = value
            End Set
        End Property

        ''' <summary>True when a merge puts the tool's items under a menu of the parent rather than beside it.</summary>
        Friend ReadOnly Property MergeAsChildTool() As Boolean
            Get
                Return Me.SharedProps.MergeType = MenuMergeType.MergeItems
            End Get
        End Property

        ''' <summary>The popup tool whose instance this tool is attached to as its parent (a tearaway's menu).</summary>
        Friend Property AttachedParentTool() As ToolBase
            Get
                Return Me._attachedParentTool
            End Get
            Set(ByVal value As ToolBase)
                Me._attachedParentTool = value
            End Set
        End Property

        Friend Sub AttachToUnderlyingTool()
            If Me._underlyingTool IsNot Nothing Then Me._sharedProps = Me._underlyingTool.SharedProps
        End Sub

        Friend Property Inherited() As Boolean
            Get
                Return Me._inherited
            End Get
            Set(ByVal value As Boolean)
                Me._inherited = value
            End Set
        End Property

        Friend ReadOnly Property InheritedResolved() As Boolean
            Get
                Return Me._inherited OrElse (Me._sharedProps IsNot Nothing AndAlso Me._sharedProps.RootTool IsNot Nothing AndAlso Me._sharedProps.RootTool._inherited)
            End Get
        End Property

        ''' <summary>True for tools the manager makes for itself (system buttons, quick customize...).</summary>
        Friend Overridable ReadOnly Property IsSpecialTool() As Boolean
            Get
                Return False
            End Get
        End Property

#End Region

#Region "Cloning"

        ''' <summary>A copy of the tool: a new instance sharing the props (cloneNewInstance) or a new tool.</summary>
        Protected Friend Overridable Function Clone(ByVal cloneNewInstance As Boolean) As ToolBase
            Dim copy As ToolBase = DirectCast(Activator.CreateInstance(Me.GetType(), New Object() {Me.Key}), ToolBase)
            copy.InitializeFrom(Me, cloneNewInstance)
            Return copy
        End Function

        Protected Friend Overridable Sub InitializeFrom(ByVal sourceTool As ToolBase, ByVal cloneNewInstance As Boolean)
            If cloneNewInstance Then
                Me._sharedProps = sourceTool.SharedProps
                Me._instanceProps = New InstanceProps(Me)
                If sourceTool._instanceProps IsNot Nothing AndAlso Not sourceTool.IsRootTool Then Me._instanceProps.InitializeFrom(sourceTool._instanceProps)
            Else
                Me._sharedProps = sourceTool.SharedProps.Clone(Me)
                Me._instanceProps = sourceTool.InstanceProps.Clone(Me)
            End If
            Me._inherited = sourceTool._inherited
            Me.tagValue = sourceTool.tagValue
        End Sub

        ''' <summary>A new tool with the same settings (for copying tools between managers).</summary>
        Friend Function CloneTool() As ToolBase
            Return Me.Clone(False)
        End Function

        Friend Sub CopyToolSettings(ByVal sourceTool As ToolBase)
            Me._sharedProps.InitializeFrom(sourceTool.SharedProps)
            Me.InstanceProps.InitializeFrom(sourceTool.InstanceProps)
        End Sub

        ''' <summary>True when other is an instance of the same tool.</summary>
        Friend Function IsSameLogicalTool(ByVal other As ToolBase) As Boolean
            Return other IsNot Nothing AndAlso If(other.UnderlyingTool, other).SharedProps Is If(Me.UnderlyingTool, Me).SharedProps
        End Function

        Public Overridable Sub Reset()
            Me.SharedProps.Reset()
            Me.InstanceProps.Reset()
            Me.ResetCustomizations()
        End Sub

        Friend Sub ResetState()
            Me._clickCount = 0
            Me._springWidth = 0
            Me._bumpedFromToolbar = False
        End Sub

        Friend Sub ResetCustomizations()
            Me._customizedCaption = Nothing
            Me._customizedDisplayStyle = ToolDisplayStyle.Default
            Me._customizedImage = Nothing
            Me._customizedIsFirstInGroup = DefaultableBoolean.Default
            Me._customizedRecentlyUsed = DefaultableBoolean.Default
            Me._customizedVisible = DefaultableBoolean.Default
        End Sub

#End Region

#Region "Customizations"

        Friend Property CustomizedCaption() As String
            Get
                Return Me._customizedCaption
            End Get
            Set(ByVal value As String)
                Me._customizedCaption = value
                Me.DirtyOwnerElements()
            End Set
        End Property

        Friend Property CustomizedDisplayStyle() As ToolDisplayStyle
            Get
                Return Me._customizedDisplayStyle
            End Get
            Set(ByVal value As ToolDisplayStyle)
                Me._customizedDisplayStyle = value
                Me.DirtyOwnerElements()
            End Set
        End Property

        Friend Property CustomizedImage() As Image
            Get
                Return Me._customizedImage
            End Get
            Set(ByVal value As Image)
                Me._customizedImage = value
                Me.DirtyOwnerElements()
            End Set
        End Property

        Friend Property CustomizedIsFirstInGroup() As DefaultableBoolean
            Get
                Return Me._customizedIsFirstInGroup
            End Get
            Set(ByVal value As DefaultableBoolean)
                Me._customizedIsFirstInGroup = value
                Me.DirtyOwnerElements()
            End Set
        End Property

        Friend Property CustomizedRecentlyUsed() As DefaultableBoolean
            Get
                Return Me._customizedRecentlyUsed
            End Get
            Set(ByVal value As DefaultableBoolean)
                Me._customizedRecentlyUsed = value
            End Set
        End Property

        Friend Property CustomizedVisible() As DefaultableBoolean
            Get
                Return Me._customizedVisible
            End Get
            Set(ByVal value As DefaultableBoolean)
                Me._customizedVisible = value
                Me.DirtyOwnerElements()
            End Set
        End Property

#End Region

#Region "Resolved settings"

        <Browsable(False)> _
        Public ReadOnly Property CaptionResolved() As String
            Get
                If Me._customizedCaption IsNot Nothing Then Return Me._customizedCaption
                If Me._instanceProps IsNot Nothing AndAlso Me._instanceProps.ShouldSerializeCaption() Then Return Me._instanceProps.Caption
                If Me.SharedProps.Caption IsNot Nothing Then Return Me.SharedProps.Caption
                Return String.Empty
            End Get
        End Property

        Friend ReadOnly Property CustomizerCaptionResolved() As String
            Get
                If Not String.IsNullOrEmpty(Me.SharedProps.CustomizerCaption) Then Return Me.SharedProps.CustomizerCaption
                If Me.CaptionResolved.Length > 0 Then Return Me.CaptionResolved
                Return Me.Key
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property CategoryResolved() As String
            Get
                Return Me.SharedProps.Category
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property DisplayStyleResolved() As ToolDisplayStyle
            Get
                If Me._customizedDisplayStyle <> ToolDisplayStyle.Default Then Return Me._customizedDisplayStyle
                If Me._instanceProps IsNot Nothing AndAlso Me._instanceProps.DisplayStyle <> ToolDisplayStyle.Default Then Return Me._instanceProps.DisplayStyle
                If Me.SharedProps.DisplayStyle <> ToolDisplayStyle.Default Then Return Me.SharedProps.DisplayStyle
                Return ToolDisplayStyle.DefaultForToolType
            End Get
        End Property

        ''' <summary>True when this instance shows its image where it is (toolbar or menu).</summary>
        Friend ReadOnly Property InstanceDisplaysImage() As Boolean
            Get
                Select Case Me.DisplayStyleResolved
                    Case ToolDisplayStyle.ImageAndText, ToolDisplayStyle.ImageOnlyOnToolbars
                        Return True
                    Case ToolDisplayStyle.TextOnlyAlways
                        Return False
                    Case ToolDisplayStyle.TextOnlyInMenus
                        Return Not Me.OwnerIsMenuInternal
                    Case Else
                        If Me.OwnerIsMenuInternal Then Return Me.DefaultInstanceDisplaysImageOnMenus
                        ' A tool without an image shows its caption instead.
                        Return Me.DefaultInstanceDisplaysImageOnToolbars AndAlso Me.GetResolvedImage() IsNot Nothing
                End Select
            End Get
        End Property

        ''' <summary>True when this instance shows its caption where it is.</summary>
        Friend ReadOnly Property InstanceDisplaysText() As Boolean
            Get
                If Me.OwnerIsMenuInternal Then Return True
                Select Case Me.DisplayStyleResolved
                    Case ToolDisplayStyle.ImageAndText, ToolDisplayStyle.TextOnlyAlways
                        Return True
                    Case ToolDisplayStyle.ImageOnlyOnToolbars, ToolDisplayStyle.TextOnlyInMenus
                        Return Me.DisplayStyleResolved = ToolDisplayStyle.TextOnlyInMenus AndAlso Not Me.InstanceDisplaysImage
                    Case Else
                        Return Me.DefaultInstanceDisplaysTextOnToolbars OrElse Not Me.InstanceDisplaysImage
                End Select
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property EnabledResolved() As Boolean
            Get
                If Not Me.SharedProps.Enabled Then Return False
                Dim manager As UltraToolbarsManager = Me.ToolbarsManager
                Return manager Is Nothing OrElse manager.Enabled
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property VisibleResolved() As Boolean
            Get
                If Me._isHiddenByMdiMerge Then Return False
                If Me._isMdiMergeTool AndAlso Me.UnderlyingTool Is Nothing Then Return False
                If Me._customizedVisible <> DefaultableBoolean.Default Then Return Me._customizedVisible = DefaultableBoolean.True
                If Me._instanceProps IsNot Nothing AndAlso Me._instanceProps.Visible <> DefaultableBoolean.Default Then Return Me._instanceProps.Visible = DefaultableBoolean.True
                Return Me.SharedProps.Visible
            End Get
        End Property

        Friend Function IsVisible(ByVal checkOwner As Boolean) As Boolean
            If Not Me.VisibleResolved Then Return False
            If checkOwner AndAlso Me.OwnerIsToolbarInternal Then Return Me.OwningToolbarInternal.VisibleResolved
            Return True
        End Function

        Friend Function IsVisibleOnMenu(ByVal menu As PopupMenuTool) As Boolean
            Return Me.VisibleResolved AndAlso Me.IsVisibleOnMenus
        End Function

        Friend Function IsVisibleOnToolbar(ByVal toolbar As UltraToolbar) As Boolean
            If toolbar IsNot Nothing AndAlso toolbar.IsVertical Then Return Me.IsVisibleOnVerticalToolbars
            Return Me.IsVisibleOnToolbars
        End Function

        ''' <summary>True when the tool shows on a floating toolbar.</summary>
        Friend ReadOnly Property VisibleWhenFloating() As Boolean
            Get
                Return Me.VisibleResolved
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property IsFirstInGroupResolved() As Boolean
            Get
                If Me._customizedIsFirstInGroup <> DefaultableBoolean.Default Then Return Me._customizedIsFirstInGroup = DefaultableBoolean.True
                Return Me._instanceProps IsNot Nothing AndAlso Me._instanceProps.IsFirstInGroup
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property RecentlyUsedResolved() As Boolean
            Get
                If Me._customizedRecentlyUsed <> DefaultableBoolean.Default Then Return Me._customizedRecentlyUsed = DefaultableBoolean.True
                Return Me._instanceProps Is Nothing OrElse Me._instanceProps.RecentlyUsed
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property SpringResolved() As Boolean
            Get
                If Me._instanceProps IsNot Nothing AndAlso Me._instanceProps.Spring <> DefaultableBoolean.Default Then Return Me._instanceProps.Spring = DefaultableBoolean.True
                Return Me.SharedProps.Spring
            End Get
        End Property

        ''' <summary>The width a springing tool gets beyond its own on a toolbar's row.</summary>
        Friend Property SpringWidth() As Integer
            Get
                Return Me._springWidth
            End Get
            Set(ByVal value As Integer)
                Me._springWidth = value
            End Set
        End Property

        ''' <summary>True when the tool did not fit on its toolbar and shows in its overflow menu.</summary>
        Friend Property BumpedFromToolbar() As Boolean
            Get
                Return Me._bumpedFromToolbar
            End Get
            Set(ByVal value As Boolean)
                Me._bumpedFromToolbar = value
            End Set
        End Property

        ''' <summary>The tool's width: the width set on the instance or the tool (for tools whose width can be set), else its own size.</summary>
        Friend ReadOnly Property WidthResolved() As Integer
            Get
                If Not Me.ShouldSerializeWidthProperties Then Return Me.CalculateLogicalSizeOfToolInstance().Width
                If Me._instanceProps IsNot Nothing AndAlso Me._instanceProps.ShouldSerializeWidth() Then Return Me._instanceProps.Width
                If Me.SharedProps.ShouldSerializeWidth() Then Return Me.SharedProps.Width
                Return Me.CalculateLogicalSizeOfToolInstance().Width
            End Get
        End Property

        Friend ReadOnly Property MinWidthResolved() As Integer
            Get
                If Me.ShouldSerializeWidthProperties Then
                    If Me._instanceProps IsNot Nothing AndAlso Me._instanceProps.ShouldSerializeMinWidth() Then Return Me._instanceProps.MinWidth
                    If Me.SharedProps.ShouldSerializeMinWidth() Then Return Me.SharedProps.MinWidth
                End If
                Return Math.Min(Me.WidthResolved, Me.MinimumSize.Width)
            End Get
        End Property

        ''' <summary>The most a springing tool may widen to (0: no limit).</summary>
        Friend ReadOnly Property MaxWidthResolved() As Integer
            Get
                If Me.ShouldSerializeWidthProperties Then
                    If Me._instanceProps IsNot Nothing AndAlso Me._instanceProps.ShouldSerializeMaxWidth() Then Return Me._instanceProps.MaxWidth
                    If Me.SharedProps.ShouldSerializeMaxWidth() Then Return Me.SharedProps.MaxWidth
                End If
                Return 0
            End Get
        End Property

        ''' <summary>True when a springing tool grows no further than its MaxWidth.</summary>
        Friend ReadOnly Property LimitSpringUsingMaxWidth() As Boolean
            Get
                Return Me.MaxWidthResolved > 0
            End Get
        End Property

        Friend ReadOnly Property Height() As Integer
            Get
                Return Me.CalculateLogicalSizeOfToolInstance().Height
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property ShortcutResolved() As Shortcut
            Get
                If Me.SharedProps.IsShortcutCustomized Then Return Me.SharedProps.CustomizedShortcut
                Return Me.SharedProps.Shortcut
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property ToolTipTextResolved() As String
            Get
                If Not String.IsNullOrEmpty(Me.SharedProps.ToolTipText) Then Return Me.SharedProps.ToolTipText
                Return Me.CaptionResolved.Replace("&", "")
            End Get
        End Property

        Friend ReadOnly Property AllowMultipleInstancesResolved() As Boolean
            Get
                Return Me.SharedProps.AllowMultipleInstances
            End Get
        End Property

        Friend ReadOnly Property AccessibleRoleResolved() As AccessibleRole
            Get
                If Me.SharedProps.AccessibleRole <> AccessibleRole.Default Then Return Me.SharedProps.AccessibleRole
                Return Me.DefaultAccessibleRole
            End Get
        End Property

        Friend ReadOnly Property DefaultActionInternal() As String
            Get
                Return Me.DefaultAction
            End Get
        End Property

        Friend Sub DoDefaultActionInternal()
            Me.DoDefaultAction()
        End Sub

        Friend ReadOnly Property KeyboardShortcut() As String
            Get
                Return Me.SharedProps.ShortcutString
            End Get
        End Property

        ''' <summary>True when charCode is the tool's mnemonic (the letter after &amp; in its caption).</summary>
        Friend Function IsMnemonic(ByVal charCode As Char) As Boolean
            Return Control.IsMnemonic(charCode, Me.CaptionResolved)
        End Function

        ''' <summary>The tool is on a toolbar docked to the left or right (or a vertical floating one).</summary>
        Friend ReadOnly Property IsVertical() As Boolean
            Get
                Dim toolbar As UltraToolbar = Me.OwningToolbarInternal
                Return toolbar IsNot Nothing AndAlso toolbar.IsVertical
            End Get
        End Property

        Friend ReadOnly Property IsToolbarBeingDragged() As Boolean
            Get
                Dim manager As UltraToolbarsManager = Me.ToolbarsManagerInControl
                Return manager IsNot Nothing AndAlso manager.ToolbarBeingDragged IsNot Nothing AndAlso manager.ToolbarBeingDragged Is Me.OwningToolbarInternal
            End Get
        End Property

        <Browsable(False)> _
        Public Property IsActiveTool() As Boolean
            Get
                Dim manager As UltraToolbarsManager = Me.ToolbarsManagerInControl
                Return manager IsNot Nothing AndAlso manager.ActiveTool Is Me
            End Get
            Friend Set(ByVal value As Boolean)
                Dim manager As UltraToolbarsManager = Me.ToolbarsManagerInControl
                If manager Is Nothing OrElse value = (manager.ActiveTool Is Me) Then Return
                manager.InternalSetActiveTool(Me, value, False)
            End Set
        End Property

        Friend Overridable ReadOnly Property HasFocus() As Boolean
            Get
                Return Me.IsActiveTool
            End Get
        End Property

        Friend Overridable ReadOnly Property IsEditValueNullable() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>Puts the tool's editor into edit mode on the embeddable element inside the tool's element, with the
        ''' keyboard, as a click into the tool does (Tab onto the tool calls this). A tool without an editor stays as it is.</summary>
        Friend Overridable Sub EnterEditMode()
            Dim editor As EmbeddableEditorBase = Me.Editor
            If editor Is Nothing OrElse Me._uiElement Is Nothing Then Return
            Dim element As EmbeddableUIElementBase = TryCast(Me._uiElement.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
            If element IsNot Nothing AndAlso editor.EnterEditMode(element) Then editor.Focus()
        End Sub

        ''' <summary>The text the tool's edit started from (the manager's editor owner sets it as the edit begins).</summary>
        Friend WriteOnly Property TextBeforeEdit() As String
            Set(ByVal value As String)
                Me._textBeforeEdit = value
            End Set
        End Property

#End Region

#Region "Images and appearance"

        Friend ReadOnly Property ImageList() As ImageList
            Get
                Dim manager As UltraToolbarsManager = Me.ToolbarsManager
                If manager Is Nothing Then Return Nothing
                If Me.UseLargeImagesOnToolbarResolved Then Return manager.ImageListLarge
                Return manager.ImageListSmall
            End Get
        End Property

        Friend ReadOnly Property UseLargeImagesOnToolbarResolved() As Boolean
            Get
                Dim manager As UltraToolbarsManager = Me.ToolbarsManager
                If Me.OwnerIsMenuInternal Then Return manager IsNot Nothing AndAlso manager.UseLargeImagesOnMenu
                Return manager IsNot Nothing AndAlso manager.UseLargeImagesOnToolbar
            End Get
        End Property

        Friend ReadOnly Property ImageSizeToolbarResolved() As Size
            Get
                Dim manager As UltraToolbarsManager = Me.ToolbarsManager
                If manager Is Nothing Then Return New Size(16, 16)
                If Me.UseLargeImagesOnToolbarResolved Then Return manager.ImageSizeLarge
                Return manager.ImageSizeSmall
            End Get
        End Property

        ''' <summary>Resolves the tool's appearance for its place (toolbar or menu).</summary>
        Friend Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean)
            Me.ResolveAppearanceHelper(False, False, appearance, requestedProps, drawAsActive, drawAsPressed, False)
        End Sub

        Friend Sub ResolveAppearance(ByVal editArea As Boolean, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean)
            Me.ResolveAppearanceHelper(editArea, False, appearance, requestedProps, drawAsActive, drawAsPressed, False)
        End Sub

        ''' <summary>Merges, in order, the pressed and hot-track appearances, the tool's, its owner's and the manager's.</summary>
        Friend Sub ResolveAppearanceHelper(ByVal editArea As Boolean, ByVal forceToolbar As Boolean, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean, ByVal forceMenu As Boolean)
            Dim manager As UltraToolbarsManager = Me.ToolbarsManagerInControl
            Dim largeImages As Boolean = Me.UseLargeImagesOnToolbarResolved
            Dim menuSettings As MenuSettings = Nothing
            Dim toolbarSettings As ToolbarSettings = Nothing
            If manager IsNot Nothing Then
                menuSettings = manager.MenuSettings
                toolbarSettings = manager.ToolbarSettings
            End If

            If drawAsPressed Then Me.ResolveAppearancePhase(AppearanceResolutionPhase.Pressed, manager, menuSettings, toolbarSettings, appearance, requestedProps, editArea, drawAsActive, drawAsPressed, largeImages)
            If drawAsActive Then Me.ResolveAppearancePhase(AppearanceResolutionPhase.HotTrack, manager, menuSettings, toolbarSettings, appearance, requestedProps, editArea, drawAsActive, drawAsPressed, largeImages)
            Me.ResolveAppearancePhase(AppearanceResolutionPhase.CoreAppearanceFromTool, manager, menuSettings, toolbarSettings, appearance, requestedProps, editArea, drawAsActive, drawAsPressed, largeImages)
            Me.ResolveAppearancePhase(AppearanceResolutionPhase.Tool, manager, menuSettings, toolbarSettings, appearance, requestedProps, editArea, drawAsActive, drawAsPressed, largeImages)
            Me.ResolveAppearancePhase(AppearanceResolutionPhase.ToolOwner, manager, menuSettings, toolbarSettings, appearance, requestedProps, editArea, drawAsActive, drawAsPressed, largeImages)
            Me.ResolveAppearancePhase(AppearanceResolutionPhase.Base, manager, menuSettings, toolbarSettings, appearance, requestedProps, editArea, drawAsActive, drawAsPressed, largeImages)
        End Sub

        Protected Overridable Sub ResolveAppearancePhase(ByVal phase As AppearanceResolutionPhase, ByVal manager As UltraToolbarsManager, ByVal menuSettings As MenuSettings, ByVal toolbarSettings As ToolbarSettings, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal editArea As Boolean, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean, ByVal largeImages As Boolean)
            Dim onMenu As Boolean = Me.OwnerIsMenuInternal
            Dim onToolbar As Boolean = Me.OwnerIsToolbarInternal
            Select Case phase
                Case AppearanceResolutionPhase.Tool, AppearanceResolutionPhase.HotTrack, AppearanceResolutionPhase.Pressed
                    If Me._instanceProps IsNot Nothing Then Me._instanceProps.MergeAppearance(phase, appearance, requestedProps, largeImages, onMenu, onToolbar)
                    Me.SharedProps.MergeAppearance(phase, appearance, requestedProps, largeImages, onMenu, onToolbar)
                    If phase = AppearanceResolutionPhase.Tool AndAlso Me._customizedImage IsNot Nothing AndAlso (requestedProps And AppearancePropFlags.Image) <> 0 Then
                        appearance.Image = Me._customizedImage
                        requestedProps = requestedProps And Not AppearancePropFlags.Image
                    End If
                Case AppearanceResolutionPhase.Base
                    If (requestedProps And AppearancePropFlags.ForeColor) <> 0 Then
                        appearance.ForeColor = If(Me.EnabledResolved, SystemColors.ControlText, SystemColors.GrayText)
                        requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
                    End If
                    If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                        appearance.BackColor = If(drawAsActive, SystemColors.Highlight, SystemColors.Control)
                        requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                    End If
            End Select
        End Sub

        Protected Friend Overridable Function GetColorRemapTable(ByVal image As Object, ByVal isOnToolbar As Boolean) As System.Drawing.Imaging.ColorMap()
            Return Nothing
        End Function

        ''' <summary>The image the tool shows: its appearance's image, else its default image.</summary>
        Friend Function GetResolvedImage() As Image
            Dim appearance As New AppearanceData()
            Dim flags As AppearancePropFlags = AppearancePropFlags.Image
            Me.ResolveAppearance(appearance, flags, False, False)
            Return If(appearance.GetImage(Me.ImageList), Me.DefaultImage)
        End Function

        Protected Friend Overridable ReadOnly Property DefaultImage() As System.Drawing.Image
            Get
                Return Nothing
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DefaultTextHAlign() As HAlign
            Get
                Return HAlign.Left
            End Get
        End Property

#End Region

#Region "Elements, sizes and tool tips"

        ''' <summary>The element the tool was last shown with.</summary>
        Friend Property UIElement() As UIElement
            Get
                Return Me._uiElement
            End Get
            Set(ByVal value As UIElement)
                Me._uiElement = value
            End Set
        End Property

        ''' <summary>Makes the owner lay its elements out again.</summary>
        Friend Sub DirtyOwnerElements()
            Dim parent As ToolsCollectionBase = Me._parentCollection
            If parent IsNot Nothing Then parent.BumpVersion()
            Dim toolbar As UltraToolbar = Me.OwningToolbarInternal
            Dim manager As UltraToolbarsManager = Me.ToolbarsManagerInControl
            If manager IsNot Nothing Then manager.DirtyAllElements()
        End Sub

        Friend Function GetSubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
            Return Me.SubObjectPropChangeHandler
        End Function

        ''' <summary>Notifies the tool's listeners (its collection, the manager) of a change of propId.</summary>
        Friend Sub CallNotifyPropChange(ByVal propId As Object)
            Me.NotifyPropChange(propId)
            Me.DirtyOwnerElements()
        End Sub

        Friend Sub CallNotifyPropChange(ByVal propId As Object, ByVal trigger As PropChangeInfo)
            Me.NotifyPropChange(propId, trigger)
            Me.DirtyOwnerElements()
        End Sub

        ''' <summary>Refuses changes to a tool the designer marked as inherited.</summary>
        Friend Sub VerifyCanBeModified()
            If Me.InheritedResolved Then Throw New NotSupportedException("An inherited tool cannot be modified.")
        End Sub

        ''' <summary>The size of the caption in the tool's font.</summary>
        Protected Friend Overridable Function GetTextSize() As Size
            Dim appearance As New AppearanceData()
            Dim props As AppearancePropFlags = AppearancePropFlags.FontData
            Me.ResolveAppearance(appearance, props, False, False)
            Return Me.GetTextSize(appearance)
        End Function

        Friend Function GetTextSize(ByVal appearance As AppearanceData) As Size
            Dim text As String = Me.CaptionResolved
            If text.Length = 0 Then Return Size.Empty
            Dim manager As UltraToolbarsManager = Me.ToolbarsManagerInControl
            Dim font As Font = If(manager IsNot Nothing AndAlso manager.MenuFont IsNot Nothing, manager.MenuFont, Control.DefaultFont)
            Return TextRenderer.MeasureText(text.Replace("&&", "&"), font, New Size(Integer.MaxValue, Integer.MaxValue), TextFormatFlags.SingleLine)
        End Function

        ''' <summary>Button size: image and caption as the display style says, with padding and border.</summary>
        Friend Function CalculateLogicalSizeOfToolInstanceAsButton() As Size
            Return ButtonTool.CalculateLogicalSizeOfToolInstanceHelper(Me)
        End Function

        Protected Friend Overridable Function CalculateLogicalSizeOfToolInstance() As System.Drawing.Size
            Return Me.CalculateLogicalSizeOfToolInstanceAsButton()
        End Function

        Public Overridable ReadOnly Property MinimumSize() As System.Drawing.Size
            Get
                Return New Size(DEFAULT_MIN_TOOL_WIDTH, DEFAULT_TOOL_HEIGHT)
            End Get
        End Property

        Public Overridable ReadOnly Property DefaultSize() As System.Drawing.Size
            Get
                Return New Size(DEFAULT_TOOL_WIDTH, DEFAULT_TOOL_HEIGHT)
            End Get
        End Property

        Public Overridable ReadOnly Property Bounds() As Rectangle
            Get
                If Me._uiElement Is Nothing Then Return Rectangle.Empty
                Dim rect As Rectangle = Me._uiElement.Rect
                If Me._uiElement.Control IsNot Nothing Then rect = Me._uiElement.Control.RectangleToScreen(rect)
                Return rect
            End Get
        End Property

        Public Overridable ReadOnly Property ShouldDisplayToolTip() As Boolean
            Get
                Dim manager As UltraToolbarsManager = Me.ToolbarsManagerInControl
                Return manager IsNot Nothing AndAlso manager.ShowToolTips AndAlso Me.ToolTipTextResolved.Length > 0
            End Get
        End Property

        Friend Sub DisplayToolTip()
            If Not Me.ShouldDisplayToolTip OrElse Me._uiElement Is Nothing OrElse Me._uiElement.Control Is Nothing Then Return
            If Me._toolTip Is Nothing Then Me._toolTip = New System.Windows.Forms.ToolTip()
            Dim text As String = Me.ToolTipTextResolved
            Dim manager As UltraToolbarsManager = Me.ToolbarsManagerInControl
            If manager.ShowShortcutsInToolTips AndAlso Me.KeyboardShortcut IsNot Nothing AndAlso Me.KeyboardShortcut.Length > 0 Then text &= " (" & Me.KeyboardShortcut & ")"
            Dim rect As Rectangle = Me._uiElement.Rect
            Me._toolTip.Show(text, Me._uiElement.Control, rect.Left, rect.Bottom + 2, 5000)
        End Sub

        Friend Sub HideToolTip()
            If Me._toolTip IsNot Nothing AndAlso Me._uiElement IsNot Nothing AndAlso Me._uiElement.Control IsNot Nothing Then
                Me._toolTip.Hide(Me._uiElement.Control)
            End If
        End Sub

        Friend Function IncrementClickCount() As Integer
            Me._clickCount += 1
            Return Me._clickCount
        End Function

        Friend Sub ResetClickCount()
            Me._clickCount = 0
        End Sub

        Protected Overridable Overloads Function GetToolbarUIElement(ByVal tool As ToolBase, ByVal parentElement As UIElement, ByVal previousElement As UIElement, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean) As UIElement
            Dim element As ToolUIElement = TryCast(previousElement, ToolUIElement)
            If element IsNot Nothing AndAlso element.GetType() Is GetType(ToolUIElement) Then
                element.InitializeElement(tool)
            Else
                element = New ToolUIElement(parentElement, tool)
            End If
            Return element
        End Function

        Protected Overridable Function GetVerticalToolbarUIElement(ByVal tool As ToolBase, ByVal parentElement As UIElement, ByVal previousElement As UIElement, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean) As UIElement
            Return Me.GetToolbarUIElement(tool, parentElement, previousElement, drawAsActive, drawAsPressed)
        End Function

        ''' <summary>The element showing the tool on a toolbar (called by the toolbar's layout).</summary>
        Friend Overloads Function GetToolbarUIElement(ByVal parentElement As UIElement, ByVal previousElement As UIElement, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean) As UIElement
            Dim element As UIElement
            If Me.IsVertical Then
                element = Me.GetVerticalToolbarUIElement(Me, parentElement, previousElement, drawAsActive, drawAsPressed)
            Else
                element = Me.GetToolbarUIElement(Me, parentElement, previousElement, drawAsActive, drawAsPressed)
            End If
            Me._uiElement = element
            Return element
        End Function

        Protected Friend Overridable Function GetToolbarUIElementType() As System.Type
            Return GetType(ToolUIElement)
        End Function

        Protected Friend Overridable Function GetVerticalToolbarUIElementType() As System.Type
            Return Me.GetToolbarUIElementType()
        End Function

#End Region

#Region "Events"

        Private Shared ReadOnly EventAfterToolCloseup As New Object()

        Friend ReadOnly Property Events() As EventHandlerList
            Get
                If Me._events Is Nothing Then Me._events = New EventHandlerList()
                Return Me._events
            End Get
        End Property

        ''' <summary>Raised on the tool after its dropdown closes.</summary>
        Friend Custom Event AfterToolCloseup As ToolDropdownEventHandler
            AddHandler(ByVal value As ToolDropdownEventHandler)
                Me.Events.AddHandler(EventAfterToolCloseup, value)
            End AddHandler
            RemoveHandler(ByVal value As ToolDropdownEventHandler)
                Me.Events.RemoveHandler(EventAfterToolCloseup, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ToolDropdownEventArgs)
                Dim handler As ToolDropdownEventHandler = CType(Me.Events(EventAfterToolCloseup), ToolDropdownEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        Protected Friend Overridable Sub OnAfterToolCloseup(ByVal e As ToolDropdownEventArgs)
            RaiseEvent AfterToolCloseup(Me, e)
        End Sub

        Protected Friend Overridable Sub OnAfterToolActivate(ByVal e As ToolEventArgs)
        End Sub

        Protected Friend Overridable Sub OnAfterToolDeactivate(ByVal e As ToolEventArgs)
        End Sub

        Protected Friend Overridable Sub OnAfterToolDropdown(ByVal e As ToolDropdownEventArgs)
        End Sub

        Protected Friend Overridable Sub OnBeforeToolActivate(ByVal e As CancelableToolEventArgs)
        End Sub

        Protected Friend Overridable Sub OnBeforeToolDropdown(ByVal e As BeforeToolDropdownEventArgs)
        End Sub

        Protected Friend Overridable Sub OnToolDoubleClick(ByVal e As ToolClickEventArgs)
        End Sub

        ''' <summary>The tool's own part in its ToolKeyDown event. Escape in the tool's text editor, when the manager ends the
        ''' edit for it (in edit mode, list closed, not an input key of the editor), cancels the edit: the text goes back to
        ''' the one the edit started from, and with it the tool's value and text.</summary>
        Protected Friend Overridable Sub OnToolKeyDown(ByVal e As ToolKeyEventArgs)
            Dim editor As EditorWithText = TryCast(Me.Editor, EditorWithText)
            If e.Handled OrElse e.KeyCode <> Keys.Escape OrElse editor Is Nothing OrElse Not editor.IsInEditMode OrElse Me._textBeforeEdit Is Nothing Then Return
            If editor.ElementBeingEdited.OwnerContext IsNot Me OrElse editor.IsDroppedDown OrElse editor.IsInputKey(e.KeyData) Then Return
            editor.SetText(Me._textBeforeEdit)
        End Sub

        Protected Friend Overridable Sub OnToolKeyPress(ByVal e As ToolKeyPressEventArgs)
        End Sub

        Protected Friend Overridable Sub OnToolKeyUp(ByVal e As ToolKeyEventArgs)
        End Sub

        Protected Friend Overridable Sub OnToolValueChanged(ByVal e As ToolEventArgs)
        End Sub

        Protected Friend Overridable Sub OnSelectionChanged()
        End Sub

        ''' <summary>The tool's editor changed its value: while it edits the tool, the tool keeps the value (a text tool its
        ''' text too), so that it stays when the edit ends.</summary>
        Protected Friend Overridable Sub OnValueChanged()
            Dim editor As EmbeddableEditorBase = Me.Editor
            If editor Is Nothing OrElse Not editor.IsInEditMode Then Return
            Me.EditValue = editor.Value
            Dim textTool As TextBoxTool = TryCast(Me, TextBoxTool)
            If textTool IsNot Nothing Then textTool.InternalSetText(editor.CurrentEditText)
        End Sub

        Protected Friend Overridable Sub OnToolbarManagerDisposing()
        End Sub

        ''' <summary>The tool was clicked: the manager raises ToolClick.</summary>
        Protected Friend Overridable Sub OnToolClick()
            Dim manager As UltraToolbarsManager = Me.ToolbarsManagerInControl
            If manager Is Nothing Then Return
            manager.FireEvent(ToolbarEventIds.ToolClick, New ToolClickEventArgs(If(Me.UnderlyingTool, Me), Nothing))
        End Sub

        ''' <summary>The tool's own part in its ToolClick event (after the manager's handlers).</summary>
        Protected Friend Overridable Sub OnToolClick(ByVal e As ToolClickEventArgs)
        End Sub

        Protected Friend Overridable Sub OnShortcutKeyPressed()
            Me.OnToolClick()
        End Sub

        Protected Friend Overridable Function OnEnterKeyPressed() As Boolean
            Me.OnToolClick()
            Return True
        End Function

        Protected Friend Overridable Function OnMnemonicPressed() As Boolean
            Me.OnToolClick()
            Return True
        End Function

        Protected Friend Overridable Sub OnVisibleChanged()
            Me.DirtyOwnerElements()
        End Sub

        Protected Friend Overridable Sub OnCustomizeModeBegin()
        End Sub

        Protected Friend Overridable Sub OnCustomizeModeEnd()
        End Sub

        ''' <summary>The tool is no longer the active one: its owner lays it out again, drawn without its active look.</summary>
        Protected Friend Overridable Sub OnDeactivate()
            Me.DirtyOwnerElements()
        End Sub

#End Region

#Region "What a tool type says about itself"

        Public Overridable ReadOnly Property CanActivate() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property CanSetToolWidth() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property CanSetDisplayStyle() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DefaultInstanceDisplaysTextOnToolbars() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DefaultInstanceDisplaysImageOnToolbars() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DefaultInstanceDisplaysImageOnMenus() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DefaultAllowMultipleInstances() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DefaultShowInCustomizer() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DefaultMergeType() As MenuMergeType
            Get
                Return MenuMergeType.Add
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property IsVisibleOnToolbars() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property IsVisibleOnVerticalToolbars() As Boolean
            Get
                Return Me.IsVisibleOnToolbars
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property IsVisibleOnMenus() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property ShouldSerializeWidthProperties() As Boolean
            Get
                Return Me.CanSetToolWidth
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DrawAsActive() As Boolean
            Get
                Return Me.IsActiveTool
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property IsPressed() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property IsControlContainer() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable Property Control() As System.Windows.Forms.Control
            Get
                Return Nothing
            End Get
            Set(ByVal value As System.Windows.Forms.Control)
                Throw New NotSupportedException("This tool holds no control.")
            End Set
        End Property

        Protected Friend Overridable ReadOnly Property IsContainedControlShared() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property ToolWithContainedControl() As ToolBase
            Get
                Return Nothing
            End Get
        End Property

        Protected Friend Overridable Sub InternalSetToolWithContainedControl(ByVal tool As ToolBase)
        End Sub

        ''' <summary>Gives (or takes back) the contained control to this instance, placed in dockArea.</summary>
        Friend Sub SetToolWithContainedControl(ByVal hasControl As Boolean, ByVal dockArea As UltraToolbarsDockArea)
            If Not Me.IsControlContainer Then Return
            Dim root As ToolBase = Me.SharedProps.RootTool
            If root Is Nothing Then root = Me
            If hasControl Then
                root.InternalSetToolWithContainedControl(Me)
                Dim control As Control = Me.Control
                If control IsNot Nothing AndAlso dockArea IsNot Nothing AndAlso control.Parent IsNot dockArea Then control.Parent = dockArea
            ElseIf root.ToolWithContainedControl Is Me Then
                root.InternalSetToolWithContainedControl(Nothing)
            End If
        End Sub

        Protected Friend Overridable ReadOnly Property Editor() As EmbeddableEditorBase
            Get
                Return Nothing
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property EditType() As System.Type
            Get
                Return GetType(Object)
            End Get
        End Property

        Protected Friend Overridable Property EditValue() As Object
            Get
                Return Nothing
            End Get
            Set(ByVal value As Object)
            End Set
        End Property

#End Region

#Region "Accessibility"

        Friend ReadOnly Property AccessibilityObject() As AccessibleObject
            Get
                If Me._accessibilityObject Is Nothing Then Me._accessibilityObject = New ToolAccessibleObject(Me)
                Return Me._accessibilityObject
            End Get
        End Property

        Protected Overridable ReadOnly Property DefaultAccessibleRole() As System.Windows.Forms.AccessibleRole
            Get
                Return AccessibleRole.PushButton
            End Get
        End Property

        Protected Overridable ReadOnly Property DefaultAction() As String
            Get
                Return "Press"
            End Get
        End Property

        Protected Overridable Sub DoDefaultAction()
            If Me.EnabledResolved Then Me.OnToolClick()
        End Sub

        Protected Overridable ReadOnly Property AccessibleChildCount() As Integer
            Get
                Return 0
            End Get
        End Property

        Protected Overridable Function GetAccessibleChild(ByVal index As Integer) As AccessibleObject
            Return Nothing
        End Function

        Protected Friend Overridable ReadOnly Property AccessibleState() As System.Windows.Forms.AccessibleStates
            Get
                Dim state As AccessibleStates = AccessibleStates.None
                If Not Me.EnabledResolved Then state = state Or AccessibleStates.Unavailable
                If Not Me.VisibleResolved Then state = state Or AccessibleStates.Invisible
                If Me.IsActiveTool Then state = state Or AccessibleStates.HotTracked
                Return state
            End Get
        End Property

        Protected Friend Overridable Property AccessibleValue() As String
            Get
                Return Nothing
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        ''' <summary>The accessible object of a tool.</summary>
        Public Class ToolAccessibleObject
            Inherits AccessibleObject

            Private ReadOnly _tool As ToolBase

            Public Sub New(ByVal tool As ToolBase)
                Me._tool = tool
            End Sub

            Public ReadOnly Property Tool() As ToolBase
                Get
                    Return Me._tool
                End Get
            End Property

            Friend ReadOnly Property AccessibleObject() As AccessibleObject
                Get
                    Return Me
                End Get
            End Property

            Public Overrides ReadOnly Property Bounds() As Rectangle
                Get
                    Return Me._tool.Bounds
                End Get
            End Property

            Public Overrides Property Name() As String
                Get
                    If Me._tool.SharedProps.AccessibleName IsNot Nothing Then Return Me._tool.SharedProps.AccessibleName
                    Return Me._tool.CaptionResolved.Replace("&", "")
                End Get
                Set(ByVal value As String)
                End Set
            End Property

            Public Overrides ReadOnly Property Description() As String
                Get
                    Return Me._tool.SharedProps.AccessibleDescription
                End Get
            End Property

            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get
                    Return Me._tool.AccessibleRoleResolved
                End Get
            End Property

            Public Overrides ReadOnly Property State() As AccessibleStates
                Get
                    Return Me._tool.AccessibleState
                End Get
            End Property

            Public Overrides ReadOnly Property DefaultAction() As String
                Get
                    Return Me._tool.DefaultAction
                End Get
            End Property

            Public Overrides Sub DoDefaultAction()
                Me._tool.DoDefaultAction()
            End Sub

            Public Overrides Property Value() As String
                Get
                    Return Me._tool.AccessibleValue
                End Get
                Set(ByVal value As String)
                    Me._tool.AccessibleValue = value
                End Set
            End Property

            Public Overrides Function GetChildCount() As Integer
                Return Me._tool.AccessibleChildCount
            End Function

            Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject
                Return Me._tool.GetAccessibleChild(index)
            End Function
        End Class

#End Region

    End Class

End Namespace
