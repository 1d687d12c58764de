' Stand-in for the control vendor's customize-mode classes (Infragistics.Win.UltraWinToolbars), which are not in the
' code base: the customizer interface the manager talks to in customize mode, the customize dialog, the base of the
' designer's in-place customizer, where a dragged tool would drop, the tool types and the customizer's dialogs.
' Written from their callers in UltraWinToolbars; the dialogs are plain forms (the customize dialog's pages are not
' in the code base).
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Infragistics.Win.UltraWinToolbars.Design

Namespace Infragistics.Win.UltraWinToolbars.Design

    ''' <summary>The customizer (the customize dialog or the in-place designer) the manager talks to in customize mode.</summary>
    Friend Interface IToolbarCustomizer
        Inherits IDisposable
        Sub CloseToolContextMenus()
        ReadOnly Property DialogOwner() As IWin32Window
        Sub DisplayNewToolContextMenu(ByVal tool As NewToolPlaceHolderTool, ByVal location As Point)
        Sub DisplayToolContextMenu(ByVal tool As ToolBase, ByVal location As Point)
        Sub DisplayToolbarList(ByVal screenPoint As Point)
        Sub DragItemStart(ByVal itemType As DragItemType)
        Sub DragItemEnd(ByVal itemType As DragItemType)
        ReadOnly Property ExpandToolbarsToDisplayAllTools() As Boolean
        Function IsCustomizeDialogHandle(ByVal handle As IntPtr) As Boolean
        ReadOnly Property IsEnabled() As Boolean
        Function IsPointInCurrentOpenSubForm(ByVal screenPoint As Point) As Boolean
        Function IsPointOverCustomizer(ByVal screenPoint As Point) As Boolean
        Function IsPointOverPopupMenu(ByVal screenPoint As Point) As Boolean
        Sub OnEnterCustomizeMode(ByVal manager As UltraToolbarsManager)
        Sub OnExitCustomizeMode()
        Sub OnNewCustomizeToolSelected(ByVal tool As ToolBase, ByVal mousePoint As Point)
        Sub OnToolbarClicked(ByVal toolbar As UltraToolbar)
        Sub SetCapture(ByVal capture As Boolean)
        Function ShouldDisplayInsertionPoint(ByVal tool As ToolBase, ByVal element As UIElement) As Boolean
        ReadOnly Property ShouldDisplayNewToolPlaceHolder() As Boolean
        ReadOnly Property ShouldDisplayNewToolbarButton() As Boolean
        ReadOnly Property ShouldDisplayToolbarList() As Boolean
        Function ShowDialog(ByVal form As Form) As DialogResult
    End Interface

    ''' <summary>The design-time customizer the in-place designer builds on: customize mode driven from the designer.</summary>
    Friend MustInherit Class DesignTimeToolbarCustomizerBase
        Implements IToolbarCustomizer, IDisposable

        Private _manager As UltraToolbarsManager
        Private _isDisposed As Boolean
        Private _selectedObject As Object
        Private _lastSelectedObject As Object
        Private _contextMenu As PopupMenuTool

        Protected ReadOnly Property IsDisposed() As Boolean
            Get
                Return Me._isDisposed
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property ManagerBeingDesigned() As UltraToolbarsManager
            Get
                Return Me._manager
            End Get
        End Property

        Protected Overridable ReadOnly Property IsDesignMode() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overridable ReadOnly Property ControlToReceiveCapture() As Control
            Get
                Return Me.DockWithinContainer
            End Get
        End Property

        Protected Overridable ReadOnly Property DockWithinContainer() As Control
            Get
                If Me._manager Is Nothing Then Return Nothing
                Return Me._manager.DockWithinContainer
            End Get
        End Property

        ''' <summary>The object the customizer has selected (a tool or a toolbar).</summary>
        Friend Property SelectedObject() As Object
            Get
                Return Me._selectedObject
            End Get
            Set(ByVal value As Object)
                Me._selectedObject = value
            End Set
        End Property

        Friend Property LastSelectedObject() As Object
            Get
                Return Me._lastSelectedObject
            End Get
            Set(ByVal value As Object)
                Me._lastSelectedObject = value
            End Set
        End Property

        Protected Function GetService(ByVal serviceType As Type) As Object
            If Me._manager Is Nothing OrElse Me._manager.Site Is Nothing Then Return Nothing
            Return Me._manager.Site.GetService(serviceType)
        End Function

        Public Overridable ReadOnly Property IsEnabled() As Boolean Implements IToolbarCustomizer.IsEnabled
            Get
                Return Not Me._isDisposed
            End Get
        End Property

        Private ReadOnly Property DialogOwner() As IWin32Window Implements IToolbarCustomizer.DialogOwner
            Get
                Return Me.DockWithinContainer
            End Get
        End Property

        Private ReadOnly Property ExpandToolbarsToDisplayAllTools() As Boolean Implements IToolbarCustomizer.ExpandToolbarsToDisplayAllTools
            Get
                Return True
            End Get
        End Property

        Public Overridable ReadOnly Property ShouldDisplayNewToolbarButton() As Boolean Implements IToolbarCustomizer.ShouldDisplayNewToolbarButton
            Get
                Return True
            End Get
        End Property

        Public Overridable ReadOnly Property ShouldDisplayNewToolPlaceHolder() As Boolean Implements IToolbarCustomizer.ShouldDisplayNewToolPlaceHolder
            Get
                Return True
            End Get
        End Property

        Public Overridable ReadOnly Property ShouldDisplayToolbarList() As Boolean Implements IToolbarCustomizer.ShouldDisplayToolbarList
            Get
                Return False
            End Get
        End Property

        Private Sub CloseToolContextMenus() Implements IToolbarCustomizer.CloseToolContextMenus
            If Me._contextMenu IsNot Nothing Then Me._contextMenu.ClosePopup()
        End Sub

        Private Sub DisplayNewToolContextMenu(ByVal tool As NewToolPlaceHolderTool, ByVal location As Point) Implements IToolbarCustomizer.DisplayNewToolContextMenu
            Me._selectedObject = tool
        End Sub

        ''' <summary>Selects the tool the designer's context menu is for.</summary>
        Private Sub DisplayToolContextMenu(ByVal tool As ToolBase, ByVal location As Point) Implements IToolbarCustomizer.DisplayToolContextMenu
            Me._selectedObject = tool
            Me._lastSelectedObject = tool
        End Sub

        Private Sub DisplayToolbarList(ByVal screenPoint As Point) Implements IToolbarCustomizer.DisplayToolbarList
        End Sub

        Public Overridable Sub DragItemStart(ByVal itemType As DragItemType) Implements IToolbarCustomizer.DragItemStart
        End Sub

        Public Overridable Sub DragItemEnd(ByVal itemType As DragItemType) Implements IToolbarCustomizer.DragItemEnd
        End Sub

        Public Overridable Function IsCustomizeDialogHandle(ByVal handle As System.IntPtr) As Boolean Implements IToolbarCustomizer.IsCustomizeDialogHandle
            Return False
        End Function

        Public Overridable Function IsPointInCurrentOpenSubForm(ByVal screenPt As System.Drawing.Point) As Boolean Implements IToolbarCustomizer.IsPointInCurrentOpenSubForm
            Return False
        End Function

        Private Function IsPointOverCustomizer(ByVal screenPoint As Point) As Boolean Implements IToolbarCustomizer.IsPointOverCustomizer
            Return False
        End Function

        Private Function IsPointOverPopupMenu(ByVal screenPoint As Point) As Boolean Implements IToolbarCustomizer.IsPointOverPopupMenu
            Return False
        End Function

        Private Sub OnEnterCustomizeMode(ByVal manager As UltraToolbarsManager) Implements IToolbarCustomizer.OnEnterCustomizeMode
            Me._manager = manager
        End Sub

        Private Sub OnExitCustomizeMode() Implements IToolbarCustomizer.OnExitCustomizeMode
            Me._selectedObject = Nothing
        End Sub

        Public Overridable Sub OnNewCustomizeToolSelected(ByVal tool As ToolBase, ByVal mousePoint As Point) Implements IToolbarCustomizer.OnNewCustomizeToolSelected
            Me._selectedObject = tool
        End Sub

        Public Overridable Sub OnToolbarClicked(ByVal toolbar As UltraToolbar) Implements IToolbarCustomizer.OnToolbarClicked
            Me._selectedObject = toolbar
        End Sub

        Private Sub SetCapture(ByVal capture As Boolean) Implements IToolbarCustomizer.SetCapture
            Dim control As Control = Me.ControlToReceiveCapture
            If control IsNot Nothing Then control.Capture = capture
        End Sub

        Private Function ShouldDisplayInsertionPoint(ByVal tool As ToolBase, ByVal element As UIElement) As Boolean Implements IToolbarCustomizer.ShouldDisplayInsertionPoint
            Return True
        End Function

        Public Overridable Function ShowDialog(ByVal form As Form) As DialogResult Implements IToolbarCustomizer.ShowDialog
            Return form.ShowDialog(Me.DockWithinContainer)
        End Function

        Protected Overridable Sub OnToolContextMenuCloseup(ByVal sender As Object, ByVal e As ToolDropdownEventArgs)
        End Sub

        Protected Overridable Sub OnToolContextMenuDropDown(ByVal sender As Object, ByVal e As ToolDropdownEventArgs)
        End Sub

        Protected Overridable Sub OnKeyboardHookCallback(ByVal sender As Object, ByVal e As KeyHookEventArgs)
        End Sub

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            Me._isDisposed = True
        End Sub
    End Class

    ''' <summary>The designer's quick editing of a tool in place (its caption) in the designer.</summary>
    Friend Class QuickToolCustomizer
        Implements IDisposable

        Private _tool As ToolBase

        ''' <summary>Starts editing tool in place; False when the tool cannot be edited so.</summary>
        Friend Function EnterQuickCustomizeMode(ByVal tool As ToolBase) As Boolean
            Me._tool = tool
            Return False
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Me._tool = Nothing
        End Sub
    End Class

    ''' <summary>A tool (or a separator) in the customizer's command list.</summary>
    Friend Class ToolWrapper
        Private ReadOnly _tool As ToolBase
        Private ReadOnly _isSeparator As Boolean

        Friend Sub New(ByVal tool As ToolBase)
            Me._tool = tool
        End Sub

        Friend Sub New(ByVal tool As ToolBase, ByVal isSeparator As Boolean)
            Me._tool = tool
            Me._isSeparator = isSeparator
        End Sub

        Friend ReadOnly Property Tool() As ToolBase
            Get
                Return Me._tool
            End Get
        End Property

        Friend ReadOnly Property IsSeparator() As Boolean
            Get
                Return Me._isSeparator
            End Get
        End Property

        Public Overrides Function ToString() As String
            If Me._isSeparator Then Return "----"
            Return Me._tool.CustomizerCaptionResolved.Replace("&", "")
        End Function
    End Class

    ''' <summary>A category in the customizer's category list.</summary>
    Friend Class CategoryWrapper
        Private ReadOnly _text As String
        Private ReadOnly _type As CategoryType

        Friend Sub New(ByVal text As String, ByVal type As CategoryType)
            Me._text = text
            Me._type = type
        End Sub

        Friend ReadOnly Property Text() As String
            Get
                Return Me._text
            End Get
        End Property

        Friend ReadOnly Property Type() As CategoryType
            Get
                Return Me._type
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Me._text
        End Function
    End Class

    ''' <summary>Where tools of a tool type may go: on menus, on toolbars, on vertical toolbars.</summary>
    Friend Class ToolPlacementInfo
        Private _toolId As Guid
        Private ReadOnly _toolType As Type
        Private ReadOnly _onMenus As Boolean
        Private ReadOnly _onToolbars As Boolean
        Private ReadOnly _onVerticalToolbars As Boolean

        Private Sub New(ByVal toolType As Type, ByVal onMenus As Boolean, ByVal onToolbars As Boolean, ByVal onVerticalToolbars As Boolean)
            Me._toolType = toolType
            Me._onMenus = onMenus
            Me._onToolbars = onToolbars
            Me._onVerticalToolbars = onVerticalToolbars
        End Sub

        ''' <summary>Asks a tool of the definition's type where it goes.</summary>
        Friend Shared Function CreatePlacementInfo(ByVal toolDefinition As ToolDefinition) As ToolPlacementInfo
            Dim tool As ToolBase = toolDefinition.ToolProvider.CreateToolInstance(toolDefinition.ToolID, "placement")
            Dim info As ToolPlacementInfo
            If tool Is Nothing Then
                info = New ToolPlacementInfo(GetType(ToolBase), True, True, True)
            Else
                info = New ToolPlacementInfo(tool.GetType(), tool.IsVisibleOnMenus, tool.IsVisibleOnToolbars, tool.IsVisibleOnVerticalToolbars)
            End If
            info._toolId = toolDefinition.ToolID
            Return info
        End Function

        Friend ReadOnly Property ToolId() As Guid
            Get
                Return Me._toolId
            End Get
        End Property

        Friend ReadOnly Property ToolType() As Type
            Get
                Return Me._toolType
            End Get
        End Property

        Friend ReadOnly Property IsVisibleOnMenus() As Boolean
            Get
                Return Me._onMenus
            End Get
        End Property

        Friend ReadOnly Property IsVisibleOnToolbars() As Boolean
            Get
                Return Me._onToolbars
            End Get
        End Property

        Friend ReadOnly Property IsVisibleOnVerticalToolbars() As Boolean
            Get
                Return Me._onVerticalToolbars
            End Get
        End Property
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>The customize dialog: a plain form standing for the customizer (its pages are not in the code base).</summary>
    Public Class CustomizeDialog
        Inherits Form
        Implements IToolbarCustomizer

        Private ReadOnly _manager As UltraToolbarsManager
        Private ReadOnly _designMode As Boolean
        Private _capture As Boolean

        Public Event OnToolContextMenuClicked As EventHandler
        Public Event OnToolContextMenuClosed As EventHandler

        Friend Sub New(ByVal manager As UltraToolbarsManager, ByVal designMode As Boolean)
            Me._manager = manager
            Me._designMode = designMode
            Me.Text = SR.GetString("CustomizeDialogCaption")
            Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ShowInTaskbar = False
        End Sub

        Friend ReadOnly Property ToolCustomizer() As IToolbarCustomizer
            Get
                Return Me
            End Get
        End Property

        Private ReadOnly Property DialogOwner() As IWin32Window Implements IToolbarCustomizer.DialogOwner
            Get
                Return Me
            End Get
        End Property

        Private ReadOnly Property ExpandToolbarsToDisplayAllTools() As Boolean Implements IToolbarCustomizer.ExpandToolbarsToDisplayAllTools
            Get
                Return True
            End Get
        End Property

        Private ReadOnly Property IsEnabled() As Boolean Implements IToolbarCustomizer.IsEnabled
            Get
                Return Me.Enabled
            End Get
        End Property

        Private ReadOnly Property ShouldDisplayNewToolPlaceHolder() As Boolean Implements IToolbarCustomizer.ShouldDisplayNewToolPlaceHolder
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property ShouldDisplayNewToolbarButton() As Boolean Implements IToolbarCustomizer.ShouldDisplayNewToolbarButton
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property ShouldDisplayToolbarList() As Boolean Implements IToolbarCustomizer.ShouldDisplayToolbarList
            Get
                Return True
            End Get
        End Property

        Private Sub CloseToolContextMenus() Implements IToolbarCustomizer.CloseToolContextMenus
            RaiseEvent OnToolContextMenuClosed(Me, EventArgs.Empty)
        End Sub

        Private Sub DisplayNewToolContextMenu(ByVal tool As NewToolPlaceHolderTool, ByVal location As Point) Implements IToolbarCustomizer.DisplayNewToolContextMenu
        End Sub

        Private Sub DisplayToolContextMenu(ByVal tool As ToolBase, ByVal location As Point) Implements IToolbarCustomizer.DisplayToolContextMenu
            Me.DisplayToolContextMenu(tool, location, Rectangle.Empty, DropDownPosition.BelowExclusionRect)
        End Sub

        ''' <summary>The tool's context menu of the customize dialog's pages (not in the code base): reported as closed.</summary>
        Friend Sub DisplayToolContextMenu(ByVal tool As ToolBase, ByVal location As Point, ByVal excludeRect As Rectangle, ByVal position As DropDownPosition)
            RaiseEvent OnToolContextMenuClosed(Me, EventArgs.Empty)
        End Sub

        Private Sub DisplayToolbarList(ByVal screenPoint As Point) Implements IToolbarCustomizer.DisplayToolbarList
        End Sub

        Private Sub DragItemStart(ByVal itemType As DragItemType) Implements IToolbarCustomizer.DragItemStart
        End Sub

        Private Sub DragItemEnd(ByVal itemType As DragItemType) Implements IToolbarCustomizer.DragItemEnd
        End Sub

        Private Function IsCustomizeDialogHandle(ByVal handle As IntPtr) As Boolean Implements IToolbarCustomizer.IsCustomizeDialogHandle
            Return Me.IsHandleCreated AndAlso handle = Me.Handle
        End Function

        Private Function IsPointInCurrentOpenSubForm(ByVal screenPoint As Point) As Boolean Implements IToolbarCustomizer.IsPointInCurrentOpenSubForm
            Return False
        End Function

        Private Function IsPointOverCustomizer(ByVal screenPoint As Point) As Boolean Implements IToolbarCustomizer.IsPointOverCustomizer
            Return Me.Visible AndAlso Me.Bounds.Contains(screenPoint)
        End Function

        Private Function IsPointOverPopupMenu(ByVal screenPoint As Point) As Boolean Implements IToolbarCustomizer.IsPointOverPopupMenu
            Return False
        End Function

        Private Sub OnEnterCustomizeMode(ByVal manager As UltraToolbarsManager) Implements IToolbarCustomizer.OnEnterCustomizeMode
        End Sub

        Private Sub OnExitCustomizeMode() Implements IToolbarCustomizer.OnExitCustomizeMode
        End Sub

        Private Sub OnNewCustomizeToolSelected(ByVal tool As ToolBase, ByVal mousePoint As Point) Implements IToolbarCustomizer.OnNewCustomizeToolSelected
        End Sub

        Private Sub OnToolbarClicked(ByVal toolbar As UltraToolbar) Implements IToolbarCustomizer.OnToolbarClicked
        End Sub

        Private Sub SetCapture(ByVal capture As Boolean) Implements IToolbarCustomizer.SetCapture
            Me._capture = capture
            Me.Capture = capture
        End Sub

        Private Function ShouldDisplayInsertionPoint(ByVal tool As ToolBase, ByVal element As UIElement) As Boolean Implements IToolbarCustomizer.ShouldDisplayInsertionPoint
            Return True
        End Function

        Private Function ShowDialogForCustomizer(ByVal form As Form) As DialogResult Implements IToolbarCustomizer.ShowDialog
            Return form.ShowDialog(Me)
        End Function
    End Class

    ''' <summary>The customize dialog made when full trust is granted (same dialog).</summary>
    Friend Class CustomizeDialogEx
        Inherits CustomizeDialog

        Friend Sub New(ByVal manager As UltraToolbarsManager, ByVal designMode As Boolean)
            MyBase.New(manager, designMode)
        End Sub
    End Class

    ''' <summary>Where a dragged tool is: the tool under the point, the one the insertion point is drawn at.</summary>
    Friend Class ToolDragPointInfo
        Friend DragPoint As Point
        Friend VToolUnderDragPoint As VirtualTool
        Friend VToolContainingInsertionPoint As VirtualTool
        Friend DrawInsertionPointAtFarEnd As Boolean
        Friend IsOverNoDropZone As Boolean
        Friend IsOverToolBeingDragged As Boolean
        Friend DragCancelled As Boolean
    End Class

    ''' <summary>A tool as customize mode sees it: a real tool, or a tool element's place (toolbar or menu).</summary>
    Friend Class VirtualTool
        Private ReadOnly _tool As ToolBase
        Private ReadOnly _info As IProvideToolCustomizeInfo

        Friend Sub New(ByVal tool As ToolBase)
            Me._tool = tool
        End Sub

        Friend Sub New(ByVal info As IProvideToolCustomizeInfo)
            Me._info = info
        End Sub

        Friend ReadOnly Property IsTool() As Boolean
            Get
                Return Me._tool IsNot Nothing
            End Get
        End Property

        Friend ReadOnly Property Tool() As ToolBase
            Get
                Return Me._tool
            End Get
        End Property

        Friend ReadOnly Property ToolType() As Type
            Get
                If Me._tool Is Nothing Then Return Nothing
                Return Me._tool.GetType()
            End Get
        End Property

        Friend ReadOnly Property OwnerIsToolbar() As Boolean
            Get
                If Me._tool IsNot Nothing Then Return Me._tool.OwnerIsToolbarInternal
                Return Me._info.OwnerIsToolbar
            End Get
        End Property

        Friend ReadOnly Property OwnerIsMenu() As Boolean
            Get
                If Me._tool IsNot Nothing Then Return Me._tool.OwnerIsMenuInternal
                Return Me._info.OwnerIsMenu
            End Get
        End Property

        Friend ReadOnly Property OwningToolbar() As UltraToolbar
            Get
                If Me._tool IsNot Nothing Then Return Me._tool.OwningToolbarInternal
                Return Me._info.OwningToolbar
            End Get
        End Property

        Friend ReadOnly Property OwningMenu() As PopupMenuTool
            Get
                If Me._tool IsNot Nothing Then Return Me._tool.OwningMenuInternal
                Return Me._info.OwningMenu
            End Get
        End Property

        Friend ReadOnly Property ParentCollection() As ToolsCollectionBase
            Get
                If Me._tool IsNot Nothing Then Return Me._tool.ParentCollection
                If Me._info.OwnerIsToolbar Then Return Me._info.OwningToolbar.Tools
                If Me._info.OwnerIsMenu Then Return Me._info.OwningMenu.Tools
                Return Nothing
            End Get
        End Property

        Friend ReadOnly Property UIElement() As UIElement
            Get
                If Me._tool IsNot Nothing Then Return Me._tool.UIElement
                Return Me._info.UIElement
            End Get
        End Property

        ''' <summary>True on a vertical toolbar, where the insertion point is a horizontal line.</summary>
        Friend ReadOnly Property DrawInsertionPointVertically() As Boolean
            Get
                Return Not (Me.OwnerIsToolbar AndAlso Me.OwningToolbar IsNot Nothing AndAlso Me.OwningToolbar.IsVertical) AndAlso Not Me.OwnerIsMenu
            End Get
        End Property
    End Class

    ''' <summary>A registered tool type: who creates it and under which name.</summary>
    Friend Class ToolDefinition
        Private ReadOnly _provider As IToolProvider
        Private ReadOnly _toolID As Guid
        Private ReadOnly _customizerDisplayName As String
        Private ReadOnly _instanceNameBase As String
        Private ReadOnly _isCustom As Boolean

        Friend Sub New(ByVal provider As IToolProvider, ByVal toolID As Guid, ByVal customizerDisplayName As String, ByVal instanceNameBase As String, ByVal isCustom As Boolean)
            Me._provider = provider
            Me._toolID = toolID
            Me._customizerDisplayName = customizerDisplayName
            Me._instanceNameBase = instanceNameBase
            Me._isCustom = isCustom
        End Sub

        Friend ReadOnly Property ToolProvider() As IToolProvider
            Get
                Return Me._provider
            End Get
        End Property

        Friend ReadOnly Property ToolID() As Guid
            Get
                Return Me._toolID
            End Get
        End Property

        Friend ReadOnly Property CustomizerDisplayName() As String
            Get
                Return Me._customizerDisplayName
            End Get
        End Property

        Friend ReadOnly Property InstanceNameBase() As String
            Get
                Return Me._instanceNameBase
            End Get
        End Property

        Friend ReadOnly Property IsCustom() As Boolean
            Get
                Return Me._isCustom
            End Get
        End Property
    End Class

    ''' <summary>The window list's "More Windows..." dialog: picks one of the MDI child windows.</summary>
    Friend Class MoreWindowsDialog
        Inherits Form

        Private ReadOnly _list As New ListBox()
        Private _indexToActivate As Integer = -1

        Friend Sub New(ByVal manager As UltraToolbarsManager, ByVal tool As MdiWindowListTool)
            Me.Text = SR.GetString("MoreWindowsDialogCaption")
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me._list.Dock = DockStyle.Fill
            If tool IsNot Nothing Then
                For Each item As ListToolItem In tool.ListToolItems
                    Me._list.Items.Add(item.Text)
                Next
            End If
            AddHandler Me._list.DoubleClick, AddressOf Me.OnListDoubleClick
            Me.Controls.Add(Me._list)
        End Sub

        Private Sub OnListDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
            Me._indexToActivate = Me._list.SelectedIndex
            Me.DialogResult = DialogResult.OK
        End Sub

        ''' <summary>The list item of the window to activate (-1: none).</summary>
        Friend ReadOnly Property IndexToActivate() As Integer
            Get
                Return Me._indexToActivate
            End Get
        End Property
    End Class

    ''' <summary>Asks which container the manager's toolbars dock within.</summary>
    Friend Class ResolveDockWithinContainerDialog
        Inherits Form

        Private ReadOnly _list As New ListBox()
        Private _selected As Control

        Friend Sub New(ByVal manager As UltraToolbarsManager)
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me._list.Dock = DockStyle.Fill
            If manager.Site IsNot Nothing AndAlso manager.Site.Container IsNot Nothing Then
                For Each component As IComponent In manager.Site.Container.Components
                    If TypeOf component Is ContainerControl Then Me._list.Items.Add(component)
                Next
            End If
            AddHandler Me._list.DoubleClick, AddressOf Me.OnListDoubleClick
            Me.Controls.Add(Me._list)
        End Sub

        Private Sub OnListDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
            Me._selected = TryCast(Me._list.SelectedItem, Control)
            Me.DialogResult = DialogResult.OK
        End Sub

        Friend ReadOnly Property SelectedDockWithinContainer() As Control
            Get
                Return Me._selected
            End Get
        End Property
    End Class

    ''' <summary>Stands for a tool in the customizer's property grid.</summary>
    Friend Class CustomizeToolSurrogate
        Private ReadOnly _tool As ToolBase

        Friend Sub New(ByVal tool As ToolBase)
            Me._tool = tool
        End Sub

        Friend ReadOnly Property Tool() As ToolBase
            Get
                Return Me._tool
            End Get
        End Property
    End Class

End Namespace
