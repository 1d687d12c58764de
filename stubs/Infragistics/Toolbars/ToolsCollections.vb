' Stand-in for the control vendor's tools collections (Infragistics.Win.UltraWinToolbars): ToolsCollectionBase,
' ToolsCollection (a toolbar's, a menu's or an option set's tools, a tool's instances), RootToolsCollection (the
' manager's tools) and MergedToolsCollection (the tools an MDI merge brings in). Written from their callers in
' UltraWinToolbars. The owner (IToolsCollectionOwner) rules whether keys may repeat and whether an added tool is
' cloned into a new instance; a tool added to a toolbar or menu is an instance sharing its root tool's SharedProps.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinToolbars

    <Serializable()> _
    Public MustInherit Class ToolsCollectionBase
        Inherits KeyedSubObjectsCollectionBase
        Implements ISerializable

        Private _owner As IToolsCollectionOwner
        Private _version As Integer
        Private _newToolPlaceHolder As ToolBase

        Protected Sub New(ByVal owner As IToolsCollectionOwner)
            Me._owner = owner
        End Sub

        ''' <summary>Reads the tools back; the owner hooks them up (Initialize) once it has its manager.</summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            For Each entry As SerializationEntry In info
                If entry.ObjectType IsNot Nothing AndAlso GetType(ToolBase).IsAssignableFrom(entry.ObjectType) Then
                    Dim tool As ToolBase = TryCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(ToolBase), Nothing), ToolBase)
                    If tool IsNot Nothing Then Me.List.Add(tool)
                ElseIf entry.Name = TagSerializationName Then
                    Me.DeserializeTag(entry)
                End If
            Next
        End Sub

        ''' <summary>Writes the count and each tool.</summary>
        Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Count", Me.Count)
            For i As Integer = 0 To Me.Count - 1
                If Me(i).IsMdiMergeTool Then Continue For
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, i.ToString(), Me(i))
            Next
            Me.SerializeTag(info)
        End Sub

        Friend ReadOnly Property Owner() As IToolsCollectionOwner
            Get
                Return Me._owner
            End Get
        End Property

        Friend ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
                If Me._owner Is Nothing Then Return Nothing
                Return Me._owner.ToolbarsManager
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As ToolBase
            Get
                Return DirectCast(Me.List(index), ToolBase)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As String) As ToolBase
            Get
                Dim tool As ToolBase = Me.Find(key)
                If tool Is Nothing Then Throw New ArgumentException("Key not found: " & key)
                Return tool
            End Get
        End Property

        Public Overrides ReadOnly Property AllowDuplicateKeys() As Boolean
            Get
                Return Me._owner IsNot Nothing AndAlso Me._owner.AllowDuplicateKeysInCollection(Me)
            End Get
        End Property

        Public Overrides ReadOnly Property AllowEmptyKeys() As Boolean
            Get
                Return Me._owner IsNot Nothing AndAlso Me._owner.AllowEmptyKeysInCollection(Me)
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return Me._owner IsNot Nothing AndAlso Me._owner.CollectionIsReadOnly(Me)
            End Get
        End Property

        ''' <summary>Changes each time the tools change, so cached layouts know they are stale.</summary>
        Friend ReadOnly Property Version() As Integer
            Get
                Return Me._version
            End Get
        End Property

        Friend Sub BumpVersion()
            Me._version += 1
        End Sub

        ''' <summary>The customize-mode tool that marks where a new tool goes, shown after the tools.</summary>
        Friend Property NewToolPlaceHolder() As ToolBase
            Get
                Return Me._newToolPlaceHolder
            End Get
            Set(ByVal value As ToolBase)
                Me._newToolPlaceHolder = value
                Me.BumpVersion()
            End Set
        End Property

        ''' <summary>True for collections whose tools are at home here (not references kept by an option set or a tool's instance list).</summary>
        Private ReadOnly Property OwnsTools() As Boolean
            Get
                Return TypeOf Me Is RootToolsCollection OrElse TypeOf Me Is MergedToolsCollection OrElse _
                    (Me._owner IsNot Nothing AndAlso Me._owner.CloneToolsWhenAddedToCollection(Me))
            End Get
        End Property

        Private Function Find(ByVal key As String) As ToolBase
            If key Is Nothing Then Return Nothing
            For Each tool As ToolBase In Me.List
                If String.Compare(tool.Key, key, StringComparison.OrdinalIgnoreCase) = 0 Then Return tool
            Next
            Return Nothing
        End Function

        Public Overloads Function Exists(ByVal key As String) As Boolean
            Return Me.Find(key) IsNot Nothing
        End Function

        Public Overloads Function IndexOf(ByVal key As String) As Integer
            Dim tool As ToolBase = Me.Find(key)
            If tool Is Nothing Then Return -1
            Return Me.List.IndexOf(tool)
        End Function

        ''' <summary>Hooks the tools up once the owner has its manager (after deserialization or EndInit).</summary>
        Friend Sub Initialize(ByVal owner As IToolsCollectionOwner)
            Me._owner = owner
            For Each tool As ToolBase In Me.List.ToArray()
                If Me.OwnsTools Then tool.Initialize(Me)
            Next
            Me.BumpVersion()
        End Sub

        Public Function Add(ByVal tool As ToolBase) As Integer
            Me.VerifyNotReadOnly()
            Return Me.AddHelper(tool, True, -1)
        End Function

        ''' <summary>Adds tool as it is, with no check of the owner's rules (the manager's own placeholders).</summary>
        Friend Overloads Function InternalAdd(ByVal tool As ToolBase) As Integer
            Dim index As Integer = Me.List.Add(tool)
            tool.InternalSetParentCollection(Me)
            Me.BumpVersion()
            Return index
        End Function

        Public Sub AddRange(ByVal tools As ToolBase())
            For Each tool As ToolBase In tools
                Me.Add(tool)
            Next
        End Sub

        ''' <summary>Adds an instance of the manager's tool with the key.</summary>
        Public Function AddTool(ByVal key As String) As ToolBase
            Return Me.InsertTool(Me.Count, key)
        End Function

        ''' <summary>Inserts an instance of the manager's tool with the key at index.</summary>
        Public Function InsertTool(ByVal index As Integer, ByVal key As String) As ToolBase
            Me.VerifyNotReadOnly()
            Dim manager As UltraToolbarsManager = Me.ToolbarsManager
            If manager Is Nothing Then Throw New InvalidOperationException("The collection is not attached to an UltraToolbarsManager.")
            Dim rootTool As ToolBase = manager.Tools(key)
            Dim position As Integer = Me.AddHelper(rootTool, True, index)
            Return Me(position)
        End Function

        ''' <summary>Adds tool (or, when the owner clones, a new instance of it) at index (-1: at the end).</summary>
        Friend Function AddHelper(ByVal tool As ToolBase, ByVal cloneIfNeeded As Boolean, ByVal index As Integer) As Integer
            If tool Is Nothing Then Throw New ArgumentNullException("tool")
            If Me._owner IsNot Nothing AndAlso Not Me._owner.CanAddType(tool.GetType(), Me) Then
                Throw New NotSupportedException("This collection cannot hold tools of type " & tool.GetType().Name)
            End If

            Dim toolToAdd As ToolBase = tool
            If cloneIfNeeded AndAlso Me.OwnsTools AndAlso Not (TypeOf Me Is RootToolsCollection) AndAlso tool.ParentCollection IsNot Nothing Then
                toolToAdd = tool.Clone(True)
            End If

            If Not Me.AllowEmptyKeys AndAlso Not (TypeOf Me Is RootToolsCollection) AndAlso String.IsNullOrEmpty(toolToAdd.Key) AndAlso Me._owner IsNot Nothing Then
                Throw New ArgumentException("A tool needs a key.")
            End If
            If Not Me.AllowDuplicateKeys AndAlso Not String.IsNullOrEmpty(toolToAdd.Key) AndAlso Me.Find(toolToAdd.Key) IsNot Nothing Then
                Throw New ArgumentException("Key already exists in the collection: " & toolToAdd.Key)
            End If

            If index < 0 OrElse index > Me.List.Count Then index = Me.List.Count
            Me.List.Insert(index, toolToAdd)
            AddHandler toolToAdd.SubObjectPropChanged, Me.SubObjectPropChangeHandler

            If Me.OwnsTools Then
                If Me.ToolbarsManager IsNot Nothing OrElse TypeOf Me Is RootToolsCollection Then
                    toolToAdd.Initialize(Me)
                Else
                    toolToAdd.InternalSetParentCollection(Me)
                End If
            End If

            Me.MirrorMenuTools(toolToAdd, index)

            Me.BumpVersion()
            If Me._owner IsNot Nothing Then Me._owner.OnToolAddedToCollection(toolToAdd, Me)
            Me.NotifyPropChange(PropertyIds.Tools)
            Return index
        End Function

        ''' <summary>
        ''' A popup menu's instances (on toolbars and other menus) hold instances of the root menu's tools at
        ''' the same indexes (the callers in PopupMenuTool rely on it): a new menu instance starts with them,
        ''' and a tool put on the root menu goes on each of its instances too, sharing its instance settings.
        ''' </summary>
        Private Sub MirrorMenuTools(ByVal added As ToolBase, ByVal index As Integer)
            Dim menuInstance As PopupMenuTool = TryCast(added, PopupMenuTool)
            If menuInstance IsNot Nothing AndAlso Not menuInstance.IsRootTool AndAlso menuInstance.Tools.Count = 0 Then
                Dim rootMenu As PopupMenuTool = TryCast(menuInstance.SharedProps.RootTool, PopupMenuTool)
                If rootMenu IsNot Nothing AndAlso rootMenu IsNot menuInstance Then
                    For Each child As ToolBase In rootMenu.Tools
                        ToolsCollectionBase.AddMirroredTool(menuInstance.Tools, child, -1)
                    Next
                End If
            End If

            Dim ownerMenu As PopupMenuTool = TryCast(Me._owner, PopupMenuTool)
            If ownerMenu IsNot Nothing AndAlso ownerMenu.IsRootTool Then
                For Each other As PopupMenuTool In ToolsCollectionBase.OtherMenuInstances(ownerMenu)
                    ToolsCollectionBase.AddMirroredTool(other.Tools, added, index)
                Next
            End If
        End Sub

        Private Shared Sub AddMirroredTool(ByVal tools As ToolsCollection, ByVal rootMenuTool As ToolBase, ByVal index As Integer)
            Dim position As Integer = tools.AddHelper(rootMenuTool, True, index)
            tools(position).InternalSetInstanceProps(rootMenuTool.InstanceProps)
        End Sub

        ''' <summary>The instances of a root popup menu other than the root itself.</summary>
        Private Shared Function OtherMenuInstances(ByVal rootMenu As PopupMenuTool) As List(Of PopupMenuTool)
            Dim others As New List(Of PopupMenuTool)()
            For Each instance As ToolBase In rootMenu.SharedProps.ToolInstances
                Dim other As PopupMenuTool = TryCast(instance, PopupMenuTool)
                If other IsNot Nothing AndAlso other IsNot rootMenu Then others.Add(other)
            Next
            Return others
        End Function

        ''' <summary>Moves or copies tool to index; returns where it went.</summary>
        Friend Function InternalInsertAt(ByVal tool As ToolBase, ByVal index As Integer, ByVal cloneIfNeeded As Boolean) As Integer
            Dim current As Integer = Me.List.IndexOf(tool)
            If current >= 0 Then
                Me.ChangeIndexOf(tool, index)
                Return Me.List.IndexOf(tool)
            End If
            Return Me.AddHelper(tool, True, index)
        End Function

        Friend Sub ChangeIndexOf(ByVal tool As ToolBase, ByVal newIndex As Integer)
            Dim current As Integer = Me.List.IndexOf(tool)
            If current < 0 Then Return
            Me.List.RemoveAt(current)
            If newIndex > Me.List.Count Then newIndex = Me.List.Count
            If newIndex < 0 Then newIndex = 0
            Me.List.Insert(newIndex, tool)
            Me.BumpVersion()
            Me.NotifyPropChange(PropertyIds.Tools)
        End Sub

        Public Sub Remove(ByVal tool As ToolBase)
            Me.VerifyNotReadOnly()
            Me.RemoveHelper(tool, True)
        End Sub

        Public Sub RemoveAt(ByVal index As Integer)
            Me.Remove(Me(index))
        End Sub

        Friend Sub RemoveHelper(ByVal tool As ToolBase, ByVal removeAllInstances As Boolean)
            Me.RemoveHelper(tool, removeAllInstances, False)
        End Sub

        ''' <summary>Takes tool out; a root tool takes its instances on toolbars and menus with it.</summary>
        Friend Sub RemoveHelper(ByVal tool As ToolBase, ByVal removeAllInstances As Boolean, ByVal keepInstance As Boolean)
            If Not Me.List.Contains(tool) Then Return
            If Me._owner IsNot Nothing Then Me._owner.OnBeforeToolRemovedFromCollection(tool, Me)

            ' A tool taken off a root popup menu leaves the menu's instances too (same index).
            Dim ownerMenu As PopupMenuTool = TryCast(Me._owner, PopupMenuTool)
            If ownerMenu IsNot Nothing AndAlso ownerMenu.IsRootTool Then
                Dim index As Integer = Me.List.IndexOf(tool)
                For Each other As PopupMenuTool In ToolsCollectionBase.OtherMenuInstances(ownerMenu)
                    If index < other.Tools.Count AndAlso other.Tools(index).SharedProps Is tool.SharedProps Then
                        other.Tools.RemoveHelper(other.Tools(index), False)
                    End If
                Next
            End If

            Me.List.Remove(tool)
            RemoveHandler tool.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            If Me.OwnsTools Then
                If TypeOf Me Is RootToolsCollection AndAlso removeAllInstances Then
                    tool.SharedProps.RemoveToolInstancesHelper(False)
                End If
                tool.InternalDetach()
            End If
            Me.BumpVersion()
            If Me._owner IsNot Nothing Then Me._owner.OnToolRemovedFromCollection(tool, Me)
            Me.NotifyPropChange(PropertyIds.Tools)
        End Sub

        Public Sub Clear()
            Me.VerifyNotReadOnly()
            Me.ClearInternal()
        End Sub

        Friend Sub ClearInternal()
            For Each tool As ToolBase In Me.List.ToArray()
                Me.RemoveHelper(tool, True)
            Next
        End Sub

        ''' <summary>Gives each tool instance its own settings back (customizations undone).</summary>
        Friend Sub ResetCustomizations()
            For Each tool As ToolBase In Me.List
                tool.ResetCustomizations()
            Next
            Me.BumpVersion()
        End Sub

        Friend Function CloneIntoArrayList() As ArrayList
            Return New ArrayList(Me.List)
        End Function

        ''' <summary>The next tool after tool (Nothing: the first) that is visible, and enabled/activatable when asked.</summary>
        Friend Function GetNextTool(ByVal tool As ToolBase, ByVal mustBeVisible As Boolean, ByVal mustBeEnabled As Boolean, ByVal wrap As Boolean, ByVal mustBeActivatable As Boolean) As ToolBase
            Return Me.GetAdjacentTool(tool, 1, mustBeVisible, mustBeEnabled, wrap, mustBeActivatable)
        End Function

        Friend Function GetPreviousTool(ByVal tool As ToolBase, ByVal mustBeVisible As Boolean, ByVal mustBeEnabled As Boolean, ByVal wrap As Boolean, ByVal mustBeActivatable As Boolean) As ToolBase
            Return Me.GetAdjacentTool(tool, -1, mustBeVisible, mustBeEnabled, wrap, mustBeActivatable)
        End Function

        Private Function GetAdjacentTool(ByVal tool As ToolBase, ByVal direction As Integer, ByVal mustBeVisible As Boolean, ByVal mustBeEnabled As Boolean, ByVal wrap As Boolean, ByVal mustBeActivatable As Boolean) As ToolBase
            Dim count As Integer = Me.List.Count
            If count = 0 Then Return Nothing
            Dim start As Integer = If(tool Is Nothing, If(direction > 0, -1, count), Me.List.IndexOf(tool))
            Dim i As Integer = start
            For n As Integer = 1 To count
                i += direction
                If i >= count OrElse i < 0 Then
                    If Not wrap Then Return Nothing
                    i = If(i >= count, 0, count - 1)
                End If
                Dim candidate As ToolBase = Me(i)
                If candidate Is tool Then Return Nothing
                If mustBeVisible AndAlso Not candidate.VisibleResolved Then Continue For
                If mustBeEnabled AndAlso Not candidate.EnabledResolved Then Continue For
                If mustBeActivatable AndAlso Not candidate.CanActivate Then Continue For
                Return candidate
            Next
            Return Nothing
        End Function

        ''' <summary>The tool whose contained control is control (a control container tool).</summary>
        Friend Function GetToolThatContainsControl(ByVal control As Control) As ToolBase
            If control Is Nothing Then Return Nothing
            For Each tool As ToolBase In Me.List
                If tool.IsControlContainer AndAlso tool.Control Is control Then Return tool
                Dim popup As PopupMenuTool = TryCast(tool, PopupMenuTool)
                If popup IsNot Nothing Then
                    Dim inner As ToolBase = popup.Tools.GetToolThatContainsControl(control)
                    If inner IsNot Nothing Then Return inner
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>The enabled tool whose shortcut is the key (with Ctrl when ctrlPressed).</summary>
        Friend Function GetToolWithShortcut(ByVal keyCode As Integer, ByVal ctrlPressed As Boolean) As ToolBase
            Dim keyData As Keys = CType(keyCode, Keys)
            If ctrlPressed Then keyData = keyData Or Keys.Control
            If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then keyData = keyData Or Keys.Shift
            If (Control.ModifierKeys And Keys.Alt) = Keys.Alt Then keyData = keyData Or Keys.Alt
            For Each tool As ToolBase In Me.List
                Dim shortcut As Shortcut = tool.ShortcutResolved
                If shortcut <> Shortcut.None AndAlso CType(shortcut, Keys) = keyData AndAlso tool.EnabledResolved Then Return tool
            Next
            Return Nothing
        End Function

        ''' <summary>Shows the tools of an MDI child's collection merged into this one (Nothing: undoes the merge).</summary>
        Friend Sub MergeMdiChildTools(ByVal childTools As ToolsCollectionBase)
            For Each tool As ToolBase In Me.List.ToArray()
                If tool.IsMdiMergeTool Then
                    Me.List.Remove(tool)
                Else
                    tool.IsHiddenByMdiMerge = False
                End If
            Next

            If childTools IsNot Nothing Then
                For Each childTool As ToolBase In childTools
                    Select Case childTool.SharedProps.MergeType
                        Case MenuMergeType.Remove
                            Dim existing As ToolBase = Me.Find(childTool.Key)
                            If existing IsNot Nothing Then existing.IsHiddenByMdiMerge = True
                        Case MenuMergeType.Replace, MenuMergeType.MergeItems
                            Dim existing As ToolBase = Me.Find(childTool.Key)
                            If existing IsNot Nothing Then existing.IsHiddenByMdiMerge = True
                            Me.InsertMergeTool(childTool)
                        Case Else
                            Me.InsertMergeTool(childTool)
                    End Select
                Next
            End If

            Me.BumpVersion()
            Me.NotifyPropChange(PropertyIds.Tools)
        End Sub

        Private Sub InsertMergeTool(ByVal childTool As ToolBase)
            Dim mergeTool As ToolBase = childTool.Clone(True)
            mergeTool.InternalSetUnderlyingTool(childTool)
            mergeTool.IsMdiMergeTool = True
            mergeTool.InternalSetParentCollection(Me)
            Dim order As Integer = childTool.SharedProps.MergeOrder
            Dim index As Integer = Me.List.Count
            For i As Integer = 0 To Me.List.Count - 1
                If Me(i).SharedProps.MergeOrder > order Then
                    index = i
                    Exit For
                End If
            Next
            Me.List.Insert(index, mergeTool)
        End Sub

        ''' <summary>A change of one of the tools is passed on as a change of the collection.</summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            Me.NotifyPropChange(PropertyIds.Tools, propChange)
        End Sub

        Private Sub VerifyNotReadOnly()
            If Me.IsReadOnly Then Throw New NotSupportedException("The collection is read-only.")
        End Sub

    End Class

    <Serializable()> _
    Public Class ToolsCollection
        Inherits ToolsCollectionBase

        Public Sub New(ByVal owner As IToolsCollectionOwner)
            MyBase.New(owner)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class

    <Serializable()> _
    Public Class RootToolsCollection
        Inherits ToolsCollectionBase

        Public Sub New(ByVal owner As IToolsCollectionOwner)
            MyBase.New(owner)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class

    <Serializable()> _
    Public Class MergedToolsCollection
        Inherits ToolsCollectionBase

        Public Sub New(ByVal owner As IToolsCollectionOwner)
            MyBase.New(owner)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>The merged tool with the key (any case) whose underlying tool is of the type (Nothing: none).</summary>
        Default Friend Overloads ReadOnly Property Item(ByVal key As String, ByVal toolType As ToolTypeID) As ToolBase
            Get
                For Each tool As ToolBase In Me.List
                    If String.Compare(tool.Key, key, StringComparison.OrdinalIgnoreCase) = 0 AndAlso tool.UnderlyingToolTypeID = toolType Then Return tool
                Next
                Return Nothing
            End Get
        End Property

    End Class

End Namespace
