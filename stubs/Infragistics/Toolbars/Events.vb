' Stand-in for the control vendor's toolbar event arguments and delegates (Infragistics.Win.UltraWinToolbars),
' which are not in the code base. Written from the callers in UltraWinToolbars: what the raisers pass and what
' the handlers read.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinToolbars

    Public Class ToolEventArgs
        Inherits EventArgs
        Private ReadOnly _tool As ToolBase
        Public Sub New(ByVal tool As ToolBase)
            Me._tool = tool
        End Sub
        Public ReadOnly Property Tool() As ToolBase
            Get
                Return Me._tool
            End Get
        End Property
    End Class
    Public Delegate Sub ToolEventHandler(ByVal sender As Object, ByVal e As ToolEventArgs)

    Public Class CancelableToolEventArgs
        Inherits CancelEventArgs
        Private ReadOnly _tool As ToolBase
        Public Sub New(ByVal tool As ToolBase)
            Me._tool = tool
        End Sub
        Public ReadOnly Property Tool() As ToolBase
            Get
                Return Me._tool
            End Get
        End Property
    End Class
    Public Delegate Sub CancelableToolEventHandler(ByVal sender As Object, ByVal e As CancelableToolEventArgs)

    Public Class ToolClickEventArgs
        Inherits ToolEventArgs
        Private ReadOnly _listToolItem As ListToolItem
        Public Sub New(ByVal tool As ToolBase, ByVal listToolItem As ListToolItem)
            MyBase.New(tool)
            Me._listToolItem = listToolItem
        End Sub
        Public ReadOnly Property ListToolItem() As ListToolItem
            Get
                Return Me._listToolItem
            End Get
        End Property
    End Class
    Public Delegate Sub ToolClickEventHandler(ByVal sender As Object, ByVal e As ToolClickEventArgs)

    Public Class ToolDropdownEventArgs
        Inherits ToolEventArgs
        Private ReadOnly _sourceControl As Control
        Public Sub New(ByVal tool As ToolBase, ByVal sourceControl As Control)
            MyBase.New(tool)
            Me._sourceControl = sourceControl
        End Sub
        Public ReadOnly Property SourceControl() As Control
            Get
                Return Me._sourceControl
            End Get
        End Property
    End Class
    Public Delegate Sub ToolDropdownEventHandler(ByVal sender As Object, ByVal e As ToolDropdownEventArgs)

    Public Class BeforeToolDropdownEventArgs
        Inherits CancelableToolEventArgs
        Private ReadOnly _sourceControl As Control
        Public Sub New(ByVal tool As ToolBase, ByVal sourceControl As Control)
            MyBase.New(tool)
            Me._sourceControl = sourceControl
        End Sub
        Public ReadOnly Property SourceControl() As Control
            Get
                Return Me._sourceControl
            End Get
        End Property
    End Class
    Public Delegate Sub BeforeToolDropdownEventHandler(ByVal sender As Object, ByVal e As BeforeToolDropdownEventArgs)

    Public Class BeforeShortcutKeyProcessedEventArgs
        Inherits CancelableToolEventArgs
        Public Sub New(ByVal tool As ToolBase)
            MyBase.New(tool)
        End Sub
    End Class
    Public Delegate Sub BeforeShortcutKeyProcessedEventHandler(ByVal sender As Object, ByVal e As BeforeShortcutKeyProcessedEventArgs)

    Public Class ToolKeyEventArgs
        Inherits KeyEventArgs
        Private ReadOnly _tool As ToolBase
        Public Sub New(ByVal tool As ToolBase, ByVal keyData As Keys)
            MyBase.New(keyData)
            Me._tool = tool
        End Sub
        Public ReadOnly Property Tool() As ToolBase
            Get
                Return Me._tool
            End Get
        End Property
    End Class
    Public Delegate Sub ToolKeyEventHandler(ByVal sender As Object, ByVal e As ToolKeyEventArgs)

    Public Class ToolKeyPressEventArgs
        Inherits KeyPressEventArgs
        Private ReadOnly _tool As ToolBase
        Public Sub New(ByVal tool As ToolBase, ByVal keyChar As Char)
            MyBase.New(keyChar)
            Me._tool = tool
        End Sub
        Public ReadOnly Property Tool() As ToolBase
            Get
                Return Me._tool
            End Get
        End Property
    End Class
    Public Delegate Sub ToolKeyPressEventHandler(ByVal sender As Object, ByVal e As ToolKeyPressEventArgs)

    Public Class AfterToolDragEventArgs
        Inherits ToolEventArgs
        Private ReadOnly _action As Object
        Public Sub New(ByVal tool As ToolBase, ByVal action As Object)
            MyBase.New(tool)
            Me._action = action
        End Sub
        Public ReadOnly Property Action() As Object
            Get
                Return Me._action
            End Get
        End Property
    End Class
    Public Delegate Sub AfterToolDragEventHandler(ByVal sender As Object, ByVal e As AfterToolDragEventArgs)

    Public Class ToolbarEventArgs
        Inherits EventArgs
        Private ReadOnly _toolbar As UltraToolbar
        Public Sub New(ByVal toolbar As UltraToolbar)
            Me._toolbar = toolbar
        End Sub
        Public ReadOnly Property Toolbar() As UltraToolbar
            Get
                Return Me._toolbar
            End Get
        End Property
    End Class
    Public Delegate Sub ToolbarEventHandler(ByVal sender As Object, ByVal e As ToolbarEventArgs)

    Public Class CancelableToolbarEventArgs
        Inherits CancelEventArgs
        Private ReadOnly _toolbar As UltraToolbar
        Public Sub New(ByVal toolbar As UltraToolbar)
            Me._toolbar = toolbar
        End Sub
        Public ReadOnly Property Toolbar() As UltraToolbar
            Get
                Return Me._toolbar
            End Get
        End Property
    End Class
    Public Delegate Sub CancelableToolbarEventHandler(ByVal sender As Object, ByVal e As CancelableToolbarEventArgs)

    Public Class ToolbarModifiedEventArgs
        Inherits ToolbarEventArgs
        Private ReadOnly _changeType As ToolbarChangeType
        Public Sub New(ByVal toolbar As UltraToolbar, ByVal changeType As ToolbarChangeType)
            MyBase.New(toolbar)
            Me._changeType = changeType
        End Sub
        Public ReadOnly Property ToolbarChangeType() As ToolbarChangeType
            Get
                Return Me._changeType
            End Get
        End Property
    End Class
    Public Delegate Sub ToolbarModifiedEventHandler(ByVal sender As Object, ByVal e As ToolbarModifiedEventArgs)

    Public Class TearawayToolbarCreatedEventArgs
        Inherits ToolbarEventArgs
        Private ReadOnly _createdByUser As Boolean
        Public Sub New(ByVal toolbar As UltraToolbar, ByVal createdByUser As Boolean)
            MyBase.New(toolbar)
            Me._createdByUser = createdByUser
        End Sub
        Public ReadOnly Property CreatedByUser() As Boolean
            Get
                Return Me._createdByUser
            End Get
        End Property

        Private _destroyOnClose As Boolean = True

        ''' <summary>True when the tearaway toolbar is destroyed when it is closed.</summary>
        Public Property DestroyOnClose() As Boolean
            Get
                Return Me._destroyOnClose
            End Get
            Set(ByVal value As Boolean)
                Me._destroyOnClose = value
            End Set
        End Property
    End Class
    Public Delegate Sub TearawayToolbarCreatedEventHandler(ByVal sender As Object, ByVal e As TearawayToolbarCreatedEventArgs)

    Public Class TaskPaneToolbarEventArgs
        Inherits EventArgs
        Private ReadOnly _taskPaneToolbar As UltraTaskPaneToolbar
        Public Sub New(ByVal taskPaneToolbar As UltraTaskPaneToolbar)
            Me._taskPaneToolbar = taskPaneToolbar
        End Sub
        Public ReadOnly Property TaskPaneToolbar() As UltraTaskPaneToolbar
            Get
                Return Me._taskPaneToolbar
            End Get
        End Property
    End Class
    Public Delegate Sub TaskPaneToolbarEventHandler(ByVal sender As Object, ByVal e As TaskPaneToolbarEventArgs)

    Public Class BeforeTaskPaneToolSelectedEventArgs
        Inherits CancelableToolEventArgs
        Private ReadOnly _taskPaneToolbar As UltraTaskPaneToolbar
        Public Sub New(ByVal tool As ToolBase, ByVal taskPaneToolbar As UltraTaskPaneToolbar)
            MyBase.New(tool)
            Me._taskPaneToolbar = taskPaneToolbar
        End Sub
        Public ReadOnly Property TaskPaneToolbar() As UltraTaskPaneToolbar
            Get
                Return Me._taskPaneToolbar
            End Get
        End Property
    End Class
    Public Delegate Sub BeforeTaskPaneToolSelectedEventHandler(ByVal sender As Object, ByVal e As BeforeTaskPaneToolSelectedEventArgs)

    Public Class TaskPaneToolResizeEventArgs
        Inherits ToolEventArgs
        Private ReadOnly _control As Control
        Private ReadOnly _availableSize As Size
        Private _newControlSize As Size
        Public Sub New(ByVal tool As ToolBase, ByVal control As Control, ByVal availableSize As Size, ByVal newControlSize As Size)
            MyBase.New(tool)
            Me._control = control
            Me._availableSize = availableSize
            Me._newControlSize = newControlSize
        End Sub
        Public ReadOnly Property Control() As Control
            Get
                Return Me._control
            End Get
        End Property
        Public ReadOnly Property AvailableSize() As Size
            Get
                Return Me._availableSize
            End Get
        End Property
        Public Property NewControlSize() As Size
            Get
                Return Me._newControlSize
            End Get
            Set(ByVal value As Size)
                Me._newControlSize = value
            End Set
        End Property
    End Class
    Public Delegate Sub TaskPaneToolResizeEventHandler(ByVal sender As Object, ByVal e As TaskPaneToolResizeEventArgs)

    Public Class BeforeToolbarListDropdownEventArgs
        Inherits CancelEventArgs
        Private ReadOnly _screenPoint As Point
        Public Sub New(ByVal screenPoint As Point)
            Me._screenPoint = screenPoint
        End Sub
        Public ReadOnly Property ScreenPoint() As Point
            Get
                Return Me._screenPoint
            End Get
        End Property

        Private _showCustomizeMenuItem As Boolean = True
        Private _showLockToolbarsMenuItem As Boolean = True

        Public Property ShowCustomizeMenuItem() As Boolean
            Get
                Return Me._showCustomizeMenuItem
            End Get
            Set(ByVal value As Boolean)
                Me._showCustomizeMenuItem = value
            End Set
        End Property

        Public Property ShowLockToolbarsMenuItem() As Boolean
            Get
                Return Me._showLockToolbarsMenuItem
            End Get
            Set(ByVal value As Boolean)
                Me._showLockToolbarsMenuItem = value
            End Set
        End Property
    End Class
    Public Delegate Sub BeforeToolbarListDropdownEventHandler(ByVal sender As Object, ByVal e As BeforeToolbarListDropdownEventArgs)

    Public Class BeforeDisplayCustomizeDialogEventArgs
        Inherits CancelEventArgs
        Private ReadOnly _dialog As Object
        Public Sub New(ByVal dialog As Object)
            Me._dialog = dialog
        End Sub
        Public ReadOnly Property Dialog() As Object
            Get
                Return Me._dialog
            End Get
        End Property
    End Class
    Public Delegate Sub BeforeDisplayCustomizeDialogEventHandler(ByVal sender As Object, ByVal e As BeforeDisplayCustomizeDialogEventArgs)

End Namespace
