' Stand-in for the control vendor's explorer bar event arguments (Infragistics.Win.UltraWinExplorerBar), which are
' not in the code base. Written from the callers in UltraWinExplorerBar: what the control creates and reads back.
' The per-event names its event declarations use (GroupAddingEventArgs, ...) are these classes under project
' import aliases (App.vbproj).
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinExplorerBar

    Public Class GroupEventArgs
        Inherits EventArgs

        Private ReadOnly _group As UltraExplorerBarGroup

        Public Sub New(ByVal group As UltraExplorerBarGroup)
            Me._group = group
        End Sub

        Public ReadOnly Property Group() As UltraExplorerBarGroup
            Get
                Return Me._group
            End Get
        End Property
    End Class

    Public Class CancelableGroupEventArgs
        Inherits CancelEventArgs

        Private ReadOnly _group As UltraExplorerBarGroup

        Public Sub New(ByVal group As UltraExplorerBarGroup, ByVal cancel As Boolean)
            MyBase.New(cancel)
            Me._group = group
        End Sub

        Public ReadOnly Property Group() As UltraExplorerBarGroup
            Get
                Return Me._group
            End Get
        End Property
    End Class

    Public Class CancelableGroupExitingEditModeEventArgs
        Inherits CancelableGroupEventArgs

        Public Sub New(ByVal group As UltraExplorerBarGroup, ByVal cancel As Boolean)
            MyBase.New(group, cancel)
        End Sub
    End Class

    Public Class ItemEventArgs
        Inherits EventArgs

        Private ReadOnly _item As UltraExplorerBarItem

        Public Sub New(ByVal item As UltraExplorerBarItem)
            Me._item = item
        End Sub

        Public ReadOnly Property Item() As UltraExplorerBarItem
            Get
                Return Me._item
            End Get
        End Property
    End Class

    Public Class CancelableItemEventArgs
        Inherits CancelEventArgs

        Private ReadOnly _item As UltraExplorerBarItem

        Public Sub New(ByVal item As UltraExplorerBarItem)
            Me.New(item, False)
        End Sub

        Public Sub New(ByVal item As UltraExplorerBarItem, ByVal cancel As Boolean)
            MyBase.New(cancel)
            Me._item = item
        End Sub

        Public ReadOnly Property Item() As UltraExplorerBarItem
            Get
                Return Me._item
            End Get
        End Property
    End Class

    Public Class CancelableItemExitingEditModeEventArgs
        Inherits CancelableItemEventArgs

        Public Sub New(ByVal item As UltraExplorerBarItem, ByVal cancel As Boolean)
            MyBase.New(item, cancel)
        End Sub
    End Class

    Public Class CancelableContextMenuInitializingEventArgs
        Inherits CancelEventArgs

        Private _contextMenu As ContextMenu
        Private ReadOnly _clickArea As ClickArea
        Private ReadOnly _group As UltraExplorerBarGroup
        Private ReadOnly _item As UltraExplorerBarItem
        Private ReadOnly _explorerBar As UltraExplorerBar

        Public Sub New(ByVal explorerBar As UltraExplorerBar, ByVal contextMenu As ContextMenu, ByVal clickArea As ClickArea, ByVal cancel As Boolean, ByVal group As UltraExplorerBarGroup, ByVal item As UltraExplorerBarItem)
            MyBase.New(cancel)
            Me._explorerBar = explorerBar
            Me._contextMenu = contextMenu
            Me._clickArea = clickArea
            Me._group = group
            Me._item = item
        End Sub

        Public Property ContextMenu() As ContextMenu
            Get
                Return Me._contextMenu
            End Get
            Set(ByVal value As ContextMenu)
                Me._contextMenu = value
            End Set
        End Property

        Public ReadOnly Property ClickArea() As ClickArea
            Get
                Return Me._clickArea
            End Get
        End Property

        Public ReadOnly Property Group() As UltraExplorerBarGroup
            Get
                Return Me._group
            End Get
        End Property

        Public ReadOnly Property Item() As UltraExplorerBarItem
            Get
                Return Me._item
            End Get
        End Property
    End Class

    Public Class CancelableNavigationContextMenuInitializingEventArgs
        Inherits CancelEventArgs

        Private _navigationContextMenu As ContextMenu
        Private ReadOnly _group As UltraExplorerBarGroup

        Public Sub New(ByVal explorerBar As UltraExplorerBar, ByVal contextMenu As ContextMenu, ByVal cancel As Boolean, ByVal group As UltraExplorerBarGroup)
            MyBase.New(cancel)
            Me._navigationContextMenu = contextMenu
            Me._group = group
        End Sub

        Public Property NavigationContextMenu() As ContextMenu
            Get
                Return Me._navigationContextMenu
            End Get
            Set(ByVal value As ContextMenu)
                Me._navigationContextMenu = value
            End Set
        End Property

        Public ReadOnly Property Group() As UltraExplorerBarGroup
            Get
                Return Me._group
            End Get
        End Property
    End Class

    Public Class CancelableNavigationOptionsDialogDisplayingEventArgs
        Inherits CancelEventArgs

        Private ReadOnly _dialog As Form

        Public Sub New(ByVal dialog As Form, ByVal cancel As Boolean)
            MyBase.New(cancel)
            Me._dialog = dialog
        End Sub

        Public ReadOnly Property Dialog() As Form
            Get
                Return Me._dialog
            End Get
        End Property
    End Class

    Public Class GroupDragOverEventArgs
        Inherits GroupEventArgs

        Private _allowDrop As Boolean
        Private _dragCursor As Cursor
        Private ReadOnly _dropGroup As UltraExplorerBarGroup
        Private ReadOnly _dropPosition As GroupDropPosition
        Private ReadOnly _screenPosition As Point

        Public Sub New(ByVal group As UltraExplorerBarGroup, ByVal allowDrop As Boolean, ByVal dragCursor As Cursor, ByVal dropGroup As UltraExplorerBarGroup, ByVal dropPosition As GroupDropPosition, ByVal screenPosition As Point)
            MyBase.New(group)
            Me._allowDrop = allowDrop
            Me._dragCursor = dragCursor
            Me._dropGroup = dropGroup
            Me._dropPosition = dropPosition
            Me._screenPosition = screenPosition
        End Sub

        Public Property AllowDrop() As Boolean
            Get
                Return Me._allowDrop
            End Get
            Set(ByVal value As Boolean)
                Me._allowDrop = value
            End Set
        End Property

        Public Property DragCursor() As Cursor
            Get
                Return Me._dragCursor
            End Get
            Set(ByVal value As Cursor)
                Me._dragCursor = value
            End Set
        End Property

        Public ReadOnly Property DropGroup() As UltraExplorerBarGroup
            Get
                Return Me._dropGroup
            End Get
        End Property

        Public ReadOnly Property DropPosition() As GroupDropPosition
            Get
                Return Me._dropPosition
            End Get
        End Property

        Public ReadOnly Property ScreenPosition() As Point
            Get
                Return Me._screenPosition
            End Get
        End Property
    End Class

    Public Class GroupDroppedEventArgs
        Inherits GroupEventArgs

        Private ReadOnly _oldIndex As Integer

        Public Sub New(ByVal group As UltraExplorerBarGroup, ByVal oldIndex As Integer)
            MyBase.New(group)
            Me._oldIndex = oldIndex
        End Sub

        Public ReadOnly Property OldIndex() As Integer
            Get
                Return Me._oldIndex
            End Get
        End Property
    End Class

    Public Class ItemDragOverEventArgs
        Inherits ItemEventArgs

        Private _allowDrop As Boolean
        Private _dragAction As ItemDragAction
        Private _dragCursor As Cursor
        Private ReadOnly _screenPosition As Point
        Private ReadOnly _dropGroup As UltraExplorerBarGroup

        Public Sub New(ByVal item As UltraExplorerBarItem, ByVal allowDrop As Boolean, ByVal dragAction As ItemDragAction, ByVal dragCursor As Cursor, ByVal screenPosition As Point, ByVal dropGroup As UltraExplorerBarGroup)
            MyBase.New(item)
            Me._allowDrop = allowDrop
            Me._dragAction = dragAction
            Me._dragCursor = dragCursor
            Me._screenPosition = screenPosition
            Me._dropGroup = dropGroup
        End Sub

        Public Property AllowDrop() As Boolean
            Get
                Return Me._allowDrop
            End Get
            Set(ByVal value As Boolean)
                Me._allowDrop = value
            End Set
        End Property

        Public Property DragAction() As ItemDragAction
            Get
                Return Me._dragAction
            End Get
            Set(ByVal value As ItemDragAction)
                Me._dragAction = value
            End Set
        End Property

        Public Property DragCursor() As Cursor
            Get
                Return Me._dragCursor
            End Get
            Set(ByVal value As Cursor)
                Me._dragCursor = value
            End Set
        End Property

        Public ReadOnly Property ScreenPosition() As Point
            Get
                Return Me._screenPosition
            End Get
        End Property

        Public ReadOnly Property DropGroup() As UltraExplorerBarGroup
            Get
                Return Me._dropGroup
            End Get
        End Property
    End Class

    Public Class ItemDroppedEventArgs
        Inherits ItemEventArgs

        Private ReadOnly _dragAction As ItemDragAction
        Private ReadOnly _originalGroup As UltraExplorerBarGroup

        Public Sub New(ByVal item As UltraExplorerBarItem, ByVal dragAction As ItemDragAction, ByVal originalGroup As UltraExplorerBarGroup)
            MyBase.New(item)
            Me._dragAction = dragAction
            Me._originalGroup = originalGroup
        End Sub

        Public ReadOnly Property DragAction() As ItemDragAction
            Get
                Return Me._dragAction
            End Get
        End Property

        Public ReadOnly Property OriginalGroup() As UltraExplorerBarGroup
            Get
                Return Me._originalGroup
            End Get
        End Property
    End Class

    Public Class OpenInNewWindowEventArgs
        Inherits GroupEventArgs

        Public Sub New(ByVal group As UltraExplorerBarGroup)
            MyBase.New(group)
        End Sub
    End Class

End Namespace
