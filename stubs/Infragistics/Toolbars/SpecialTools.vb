' Stand-in for the control vendor's special tools (Infragistics.Win.UltraWinToolbars) that the manager and its
' toolbars make for themselves, which are not in the code base: the minimize/restore/close buttons of a merged
' MDI child and the system menu's commands, the close button and the navigation caption and menu of a task pane
' toolbar. Written from their callers in UltraWinToolbars.

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>Runs a window system command (minimize, restore, close...) on the form it stands for.</summary>
    Friend Class SystemActionTool
        Inherits ButtonTool

        Private Const SC_MINIMIZE As Integer = &HF020
        Private Const SC_MAXIMIZE As Integer = &HF030
        Private Const SC_CLOSE As Integer = &HF060
        Private Const SC_RESTORE As Integer = &HF120

        Friend Shared ReadOnly CachedCloseWindowTooltip As String = "Close"

        Private ReadOnly _owner As Object
        Private ReadOnly _command As Integer
        Private ReadOnly _isChecked As Boolean

        Friend Sub New(ByVal key As String, ByVal owner As Object, ByVal command As Integer, ByVal isChecked As Boolean, ByVal caption As String)
            MyBase.New(key)
            Me._owner = owner
            Me._command = command
            Me._isChecked = isChecked
            If caption IsNot Nothing Then Me.SharedProps.Caption = caption
            If command = SC_CLOSE Then Me.SharedProps.ToolTipText = CachedCloseWindowTooltip
        End Sub

        Friend ReadOnly Property IsChecked() As Boolean
            Get
                Return Me._isChecked
            End Get
        End Property

        Friend ReadOnly Property Command() As Integer
            Get
                Return Me._command
            End Get
        End Property

        Friend Overrides ReadOnly Property IsSpecialTool() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>The form the command acts on: the active MDI child of the toolbar's form, or the system menu's form.</summary>
        Private ReadOnly Property TargetForm() As Form
            Get
                Dim toolbar As UltraToolbar = TryCast(Me._owner, UltraToolbar)
                Dim manager As UltraToolbarsManager = Nothing
                If toolbar IsNot Nothing Then
                    manager = toolbar.ToolbarsManager
                Else
                    Dim menu As ToolBase = TryCast(Me._owner, ToolBase)
                    If menu IsNot Nothing Then manager = menu.ToolbarsManagerInControl
                End If
                If manager Is Nothing OrElse manager.DockWithinContainer Is Nothing Then Return Nothing
                Dim form As Form = manager.DockWithinContainer.FindForm()
                If form IsNot Nothing AndAlso form.IsMdiContainer AndAlso form.ActiveMdiChild IsNot Nothing AndAlso toolbar IsNot Nothing Then Return form.ActiveMdiChild
                Return form
            End Get
        End Property

        Protected Friend Overrides Sub OnToolClick()
            Dim form As Form = Me.TargetForm
            If form Is Nothing Then Return
            Select Case Me._command
                Case SC_CLOSE
                    form.Close()
                Case SC_MINIMIZE
                    form.WindowState = FormWindowState.Minimized
                Case SC_MAXIMIZE
                    form.WindowState = FormWindowState.Maximized
                Case SC_RESTORE
                    form.WindowState = FormWindowState.Normal
            End Select
        End Sub
    End Class

    ''' <summary>The close button of a task pane toolbar's header: hides the toolbar.</summary>
    Friend Class ToolbarCloseButtonTool
        Inherits ButtonTool

        Private ReadOnly _toolbar As UltraToolbar

        Friend Sub New(ByVal toolbar As UltraToolbar)
            MyBase.New("ToolbarClose")
            Me._toolbar = toolbar
            Me.SharedProps.ToolTipText = SystemActionTool.CachedCloseWindowTooltip
        End Sub

        Friend Overrides ReadOnly Property IsSpecialTool() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Friend Overrides Sub OnToolClick()
            Me._toolbar.Visible = False
        End Sub
    End Class

    ''' <summary>The caption of a task pane toolbar's header.</summary>
    Friend Class TaskPaneToolbarLabelTool
        Inherits LabelTool

        Private ReadOnly _toolbar As UltraTaskPaneToolbar

        Friend Sub New(ByVal toolbar As UltraTaskPaneToolbar)
            MyBase.New("TaskPaneNavigationLabel")
            Me._toolbar = toolbar
        End Sub

        Friend ReadOnly Property OwningTaskPaneToolbar() As UltraTaskPaneToolbar
            Get
                Return Me._toolbar
            End Get
        End Property

        Friend Overrides ReadOnly Property IsSpecialTool() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    ''' <summary>The menu of a task pane toolbar's header listing its tools.</summary>
    Friend Class TaskPaneToolbarMenuTool
        Inherits PopupMenuTool

        Private ReadOnly _toolbar As UltraTaskPaneToolbar

        Friend Sub New(ByVal toolbar As UltraTaskPaneToolbar)
            MyBase.New("TaskPaneNavigationMenu")
            Me._toolbar = toolbar
        End Sub

        Friend ReadOnly Property OwningTaskPaneToolbar() As UltraTaskPaneToolbar
            Get
                Return Me._toolbar
            End Get
        End Property

        Friend Overrides ReadOnly Property IsSpecialTool() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

End Namespace
