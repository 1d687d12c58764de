' Stand-in for more of the control vendor's toolbar classes (Infragistics.Win.UltraWinToolbars) that are not in the
' code base: the control container tools, the MDI merge placeholder, the color picker tool, the menu items of a
' list tool, a task pane tool and the toolbar lists, and the agent of a popup control container. Written from
' their callers in UltraWinToolbars: only the members they use.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>A tool that shows a control (shared by its instances: one instance at a time holds it).</summary>
    <Serializable()> _
    Public Class ControlContainerTool
        Inherits ToolBase
        Implements ISerializable

        Friend Const CONTROL_CONTAINER_WIDTH_BUFFER As Integer = 2

        Private Class ControlContainerExtraSharedProps
            Friend control As Control
            Friend toolWithControl As ToolBase
        End Class

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            Me.GetObjectData(info, context)
        End Sub

        Protected Overrides ReadOnly Property ExtraSharedPropsCount() As Integer
            Get
                Return MyBase.ExtraSharedPropsCount + 1
            End Get
        End Property

        Private ReadOnly Property ExtraSharedProps() As ControlContainerExtraSharedProps
            Get
                Dim props As ControlContainerExtraSharedProps = TryCast(Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount), ControlContainerExtraSharedProps)
                If props Is Nothing Then
                    props = New ControlContainerExtraSharedProps()
                    Me.SetExtraSharedProps(props, MyBase.ExtraSharedPropsCount)
                End If
                Return props
            End Get
        End Property

        Public Overrides ReadOnly Property IsControlContainer() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>True while the contained control's size changed and the toolbar has not laid it out yet.</summary>
        Friend Property ResizePending() As Boolean
            Get
                Return Me._resizePending
            End Get
            Set(ByVal value As Boolean)
                Me._resizePending = value
            End Set
        End Property

        Private _resizePending As Boolean

        Public Overrides Property Control() As Control
            Get
                Return Me.ExtraSharedProps.control
            End Get
            Set(ByVal value As Control)
                Me.ExtraSharedProps.control = value
                Me.CallNotifyPropChange(PropertyIds.Control)
            End Set
        End Property

        Protected Friend Overrides ReadOnly Property ToolWithContainedControl() As ToolBase
            Get
                Return Me.ExtraSharedProps.toolWithControl
            End Get
        End Property

        Protected Friend Overrides Sub InternalSetToolWithContainedControl(ByVal tool As ToolBase)
            Me.ExtraSharedProps.toolWithControl = tool
        End Sub

        Protected Friend Overrides Function CalculateLogicalSizeOfToolInstance() As Size
            Dim control As Control = Me.Control
            If control Is Nothing Then Return MyBase.CalculateLogicalSizeOfToolInstance()
            Return New Size(control.Width + 2 * CONTROL_CONTAINER_WIDTH_BUFFER, control.Height + 2 * CONTROL_CONTAINER_WIDTH_BUFFER)
        End Function

        Protected Overrides Function GetToolbarUIElement(ByVal tool As ToolBase, ByVal parentElement As UIElement, ByVal previousElement As UIElement, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean) As UIElement
            Dim element As ControlContainerToolUIElement = TryCast(previousElement, ControlContainerToolUIElement)
            If element Is Nothing Then element = New ControlContainerToolUIElement(parentElement, tool, tool.Control)
            Return element
        End Function

        Protected Friend Overrides Function GetToolbarUIElementType() As Type
            Return GetType(ControlContainerToolUIElement)
        End Function
    End Class

    ''' <summary>Holds the place of a merged MDI child tool in the parent's merged tools.</summary>
    Friend Class MdiMergePlaceholderTool
        Inherits ButtonTool

        Friend Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        Protected Friend Overrides ReadOnly Property IsVisibleOnToolbars() As Boolean
            Get
                Return Me.UnderlyingToolRaw IsNot Nothing
            End Get
        End Property
    End Class

    ''' <summary>A popup tool whose dropdown offers colors; SelectedColor is the color picked.</summary>
    <Serializable()> _
    Public Class PopupColorPickerTool
        Inherits PopupMenuTool
        Implements ISerializable

        Private _selectedColor As Color = Color.Black

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            Me.GetObjectData(info, context)
        End Sub

        Public Property ShowAutomaticColor As Boolean
        Public Property ShowTransparentColor As Boolean

        Public Property SelectedColor() As Color
            Get
                Return Me._selectedColor
            End Get
            Set(ByVal value As Color)
                Me._selectedColor = value
                Me.CallNotifyPropChange(PropertyIds.SelectedColor)
            End Set
        End Property
    End Class

    ''' <summary>One list item (or a command: more items, the MDI commands) of a list tool shown in a menu.</summary>
    Friend Class ListToolMenuItem
        Inherits ToolMenuItem

        Private ReadOnly _index As Integer
        Private _forceFirstInGroup As Boolean

        Friend Sub New(ByVal tool As ToolBase, ByVal listToolItemIndex As Integer)
            MyBase.New(tool)
            Me._index = listToolItemIndex
        End Sub

        Friend ReadOnly Property ListToolItemIndex() As Integer
            Get
                Return Me._index
            End Get
        End Property

        Friend Property ForceFirstInGroup() As Boolean
            Get
                Return Me._forceFirstInGroup
            End Get
            Set(ByVal value As Boolean)
                Me._forceFirstInGroup = value
            End Set
        End Property

        Private ReadOnly Property ListTool() As ListTool
            Get
                Return TryCast(Me.Tool.UnderlyingTool, ListTool)
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property Text() As String
            Get
                Dim list As ListTool = Me.ListTool
                If list Is Nothing Then Return String.Empty
                If Me._index >= 0 AndAlso Me._index < list.ListToolItems.Count Then Return list.ListToolItems(Me._index).Text
                If Me._index = -2 Then Return list.MoreItemsText
                Return String.Empty
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property IsFirstInGroup() As Boolean
            Get
                Return Me._forceFirstInGroup
            End Get
        End Property

        Protected Friend Overrides Sub OnClick()
            Dim list As ListTool = Me.ListTool
            If Me.MenuAgent IsNot Nothing Then Me.MenuAgent.CloseDropDown(False)
            If list IsNot Nothing Then list.DoDefaultActionForItem(Me._index)
        End Sub
    End Class

    ''' <summary>A task pane tool shown in the task pane's navigation menu: clicking it selects it.</summary>
    Friend Class TaskPaneToolMenuItem
        Inherits ToolMenuItem

        Friend Sub New(ByVal tool As ToolBase)
            MyBase.New(tool)
        End Sub
    End Class

    ''' <summary>A toolbar in the dock area's toolbar list: clicking it shows or hides the toolbar.</summary>
    Friend Class ToolbarListMenuItem
        Inherits MenuItemBase

        Private ReadOnly _toolbar As UltraToolbar

        Friend Sub New(ByVal toolbar As UltraToolbar)
            MyBase.New()
            Me._toolbar = toolbar
        End Sub

        Protected Friend Overrides ReadOnly Property Text() As String
            Get
                Return Me._toolbar.Text
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property IsCheckedAsVisible() As Boolean
            Get
                Return Me._toolbar.Visible
            End Get
        End Property

        Protected Friend Overrides Sub OnClick()
            If Me.MenuAgent IsNot Nothing Then Me.MenuAgent.CloseDropDown(False)
            Me._toolbar.Visible = Not Me._toolbar.Visible
        End Sub
    End Class

    ''' <summary>A toolbar in the quick-customize toolbar picker: opens its add/remove buttons menu.</summary>
    Friend Class ToolbarPickerMenuItem
        Inherits MenuItemBase

        Private ReadOnly _toolbar As UltraToolbar

        Friend Sub New(ByVal owner As Object, ByVal toolbar As UltraToolbar)
            MyBase.New()
            Me._toolbar = toolbar
        End Sub

        Protected Friend Overrides ReadOnly Property Text() As String
            Get
                Return Me._toolbar.Text
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property IsPopup() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    ''' <summary>The "Lock the toolbars" item of the toolbar list.</summary>
    Friend Class LockToolbarsMenuItem
        Inherits SpecialCommandMenuItemBase

        Friend Sub New(ByVal menuAgent As MenuAgentBase, ByVal firstInGroup As Boolean)
            MyBase.New(menuAgent)
        End Sub

        Protected Friend Overrides ReadOnly Property Text() As String
            Get
                Return SR.GetString("ToolbarListLockToolbars")
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property IsCheckedAsVisible() As Boolean
            Get
                Return Me.ToolbarsManager IsNot Nothing AndAlso Me.ToolbarsManager.LockToolbars
            End Get
        End Property

        Protected Friend Overrides Sub OnClick()
            Dim manager As UltraToolbarsManager = Me.ToolbarsManager
            If Me.MenuAgent IsNot Nothing Then Me.MenuAgent.CloseDropDown(False)
            If manager IsNot Nothing Then manager.LockToolbars = Not manager.LockToolbars
        End Sub
    End Class

    ''' <summary>The "Customize..." item: shows the customize dialog.</summary>
    Friend Class CustomizeMenuItem
        Inherits SpecialCommandMenuItemBase

        Private ReadOnly _firstInGroup As Boolean

        Friend Sub New(ByVal menuAgent As MenuAgentBase)
            Me.New(menuAgent, True)
        End Sub

        Friend Sub New(ByVal menuAgent As MenuAgentBase, ByVal firstInGroup As Boolean)
            MyBase.New(menuAgent)
            Me._firstInGroup = firstInGroup
        End Sub

        Protected Friend Overrides ReadOnly Property Text() As String
            Get
                Return SR.GetString("ToolbarListCustomize")
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property IsFirstInGroup() As Boolean
            Get
                Return Me._firstInGroup
            End Get
        End Property

        Protected Friend Overrides Sub OnClick()
            Dim manager As UltraToolbarsManager = Me.ToolbarsManager
            If Me.MenuAgent IsNot Nothing Then Me.MenuAgent.CloseDropDown(False)
            If manager IsNot Nothing Then manager.Customize()
        End Sub
    End Class

    ''' <summary>The disabled "(Empty)" item of a menu with no visible tools.</summary>
    Friend Class EmptyMenuItem
        Inherits MenuItemBase

        Private ReadOnly _menu As PopupMenuTool

        Friend Sub New(ByVal menu As PopupMenuTool)
            MyBase.New()
            Me._menu = menu
        End Sub

        Protected Friend Overrides ReadOnly Property Text() As String
            Get
                Return SR.GetString("EmptyMenuItem")
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property Enabled() As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    ''' <summary>The agent of a popup control container tool: its popup shows the tool's control.</summary>
    Friend Class PopupControlContainerAgent
        Inherits PopupToolAgentBase

        Friend Sub New(ByVal tool As ToolBase)
            MyBase.New(DirectCast(tool, PopupToolBase))
        End Sub

        Friend ReadOnly Property PopupControlTool() As PopupControlContainerToolBase
            Get
                Return TryCast(Me.PopupTool, PopupControlContainerToolBase)
            End Get
        End Property

        Friend ReadOnly Property ContainedControl() As Control
            Get
                If Me.PopupTool Is Nothing Then Return Nothing
                Return Me.PopupTool.Control
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property OkToDropDown() As Boolean
            Get
                Return Me.ContainedControl IsNot Nothing
            End Get
        End Property

        Friend Overrides Function CalculateRequiredDropDownSize() As Size
            Dim control As Control = Me.ContainedControl
            If control Is Nothing Then Return Size.Empty
            Return New Size(control.Width + 2, control.Height + 2)
        End Function

        Protected Friend Overrides Function GetPopupControl() As PopupControlBase
            Dim popup As PopupControlBase = PopupMenuControl.Create(Me)
            popup.Size = Me.CalculateRequiredDropDownSize()
            Dim control As Control = Me.ContainedControl
            If control IsNot Nothing Then
                control.Location = New Point(1, 1)
                control.Visible = True
                popup.Controls.Add(control)
            End If
            Return popup
        End Function
    End Class

    ''' <summary>A separator between two groups of tools on a toolbar.</summary>
    Public Class ToolSeparatorUIElement
        Inherits UIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    ''' <summary>The kind of a tool: its type.</summary>
    Friend NotInheritable Class ToolTypeID
        Private ReadOnly _type As Type

        Friend Sub New(ByVal type As Type)
            Me._type = type
        End Sub

        Friend Shared Function GetToolTypeIDFromType(ByVal type As Type) As ToolTypeID
            Return New ToolTypeID(type)
        End Function

        Private Shared ReadOnly _order As New ArrayList()

        ''' <summary>A number for the type, in the order the types were first seen, for sorting tools by type.</summary>
        Friend ReadOnly Property Index() As Integer
            Get
                If Me._type Is Nothing Then Return -1
                SyncLock _order
                    Dim i As Integer = _order.IndexOf(Me._type)
                    If i < 0 Then i = _order.Add(Me._type)
                    Return i
                End SyncLock
            End Get
        End Property

        Public Shared Operator =(ByVal a As ToolTypeID, ByVal b As ToolTypeID) As Boolean
            Return a._type Is b._type
        End Operator

        Public Shared Operator <>(ByVal a As ToolTypeID, ByVal b As ToolTypeID) As Boolean
            Return a._type IsNot b._type
        End Operator
    End Class

    ''' <summary>What a dropped tool does (how AfterToolDragEnd reports it).</summary>
    Public Enum ToolDragAction
        Move
        Copy
        Remove
    End Enum

    ''' <summary>A status bar that can show a tool's description.</summary>
    Public Interface IStatusBar
        Property StatusText() As String
        Property AutoSense() As Boolean
    End Interface

End Namespace
