' Stand-in for the control vendor's toolbar interfaces (Infragistics.Win.UltraWinToolbars), which are not in the
' code base. Written from the implementers and callers in UltraWinToolbars.

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>The owner of a tools collection (the manager, a toolbar, a popup menu) rules what it accepts.</summary>
    Public Interface IToolsCollectionOwner
        Function AllowDuplicateKeysInCollection(ByVal toolsCollection As ToolsCollectionBase) As Boolean
        Function AllowEmptyKeysInCollection(ByVal toolsCollection As ToolsCollectionBase) As Boolean
        Function CloneToolsWhenAddedToCollection(ByVal toolsCollection As ToolsCollectionBase) As Boolean
        Function CollectionIsReadOnly(ByVal toolsCollection As ToolsCollectionBase) As Boolean
        ReadOnly Property ToolbarsManager() As UltraToolbarsManager
        ReadOnly Property [Object]() As Object
        Sub OnToolAddedToCollection(ByVal tool As ToolBase, ByVal toolsCollection As ToolsCollectionBase)
        Sub OnBeforeToolRemovedFromCollection(ByVal tool As ToolBase, ByVal toolsCollection As ToolsCollectionBase)
        Sub OnToolRemovedFromCollection(ByVal tool As ToolBase, ByVal toolsCollection As ToolsCollectionBase)
        Function CanAddType(ByVal type As Type, ByVal toolsCollection As ToolsCollectionBase) As Boolean
    End Interface

End Namespace

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>A tool element that says whether the user may resize it in customize mode.</summary>
    Public Interface IProvideToolElementResizeInfo
        ReadOnly Property CanResizeHeight() As Boolean
        ReadOnly Property CanResizeWidth() As Boolean
    End Interface

    ''' <summary>Where a tool shown in customize mode sits (a toolbar or a menu) and its element.</summary>
    Public Interface IProvideToolCustomizeInfo
        ReadOnly Property OwnerIsMenu() As Boolean
        ReadOnly Property OwnerIsToolbar() As Boolean
        ReadOnly Property OwningMenu() As PopupMenuTool
        ReadOnly Property OwningToolbar() As UltraToolbar
        ReadOnly Property UIElement() As UIElement
    End Interface

    ''' <summary>Creates tools of a registered tool type.</summary>
    Public Interface IToolProvider
        Function CreateToolInstance(ByVal toolID As Guid, ByVal key As String) As ToolBase
    End Interface

    ''' <summary>An element that opens a dropdown.</summary>
    Public Interface IPopupElement
        Sub ShowDropdown(ByVal delay As Boolean)
    End Interface

End Namespace
