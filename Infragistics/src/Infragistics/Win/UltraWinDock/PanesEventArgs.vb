' Defines the argument classes passed to dock manager event handlers. Each class holds references
' set once in its constructor and exposes them through read-only properties. The classes carry a
' single pane, a control pane, a pane with a button, an array of panes, a pane with a creation
' flag, or the details of a dock change. The cancelable variants derive from CancelEventArgs, so a
' handler can set Cancel. BeforeDockChangeEventArgs builds on CancelablePaneEventArgs. No argument
' is validated, and Nothing is stored as given.
Namespace Infragistics.Win.UltraWinDock

    ''' <summary>
    ''' EventArgs class for PaneActivated, PaneBeginDrag, PaneEndDrag, PaneCustomDrawCaption event.
    ''' </summary>
    Public Class PaneEventArgs
        Inherits EventArgs

#Region "Member Variables"

        ''' <summary>
        ''' Set only by the constructor. There is no setter, so a handler cannot replace the pane.
        ''' </summary>
        Private m_pane As DockablePaneBase = Nothing

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Stores the pane as given, without any check.
        ''' </summary>
        Public Sub New(ByVal pane As DockablePaneBase)
            Me.m_pane = pane
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property Pane() As DockablePaneBase
            Get
                Return Me.m_pane
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' EventArgs class for events whose event handler takes in a <see cref="DockableControlPane"/> instance.
    ''' </summary>
    Public Class ControlPaneEventArgs
        Inherits EventArgs

#Region "Member Variables"

        ''' <summary>
        ''' Typed as DockableControlPane rather than the base pane type, so handlers reach
        ''' control-pane members without a cast.
        ''' </summary>
        Private m_pane As DockableControlPane = Nothing

#End Region

#Region "Constructor"

        Public Sub New(ByVal pane As DockableControlPane)
            Me.m_pane = pane
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property Pane() As DockableControlPane
            Get
                Return Me.m_pane
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' EventArgs class for PaneActivating event.
    ''' </summary>
    Public Class CancelablePaneEventArgs
        Inherits System.ComponentModel.CancelEventArgs

#Region "Member Variables"

        ''' <summary>
        ''' The Cancel flag comes from CancelEventArgs and starts out False.
        ''' </summary>
        Private m_pane As DockablePaneBase = Nothing

#End Region

#Region "Constructor"

        Public Sub New(ByVal pane As DockablePaneBase)
            Me.m_pane = pane
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property Pane() As DockablePaneBase
            Get
                Return Me.m_pane
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' EventArgs class for events for which the event handler takes in a button and a pane.
    ''' </summary>
    Public Class PaneButtonEventArgs
        Inherits EventArgs

        Private m_button As PaneButton
        Private m_pane As DockablePaneBase

        ''' <summary>
        ''' Takes the pane first and then the button.
        ''' </summary>
        Public Sub New(ByVal pane As DockablePaneBase, ByVal button As PaneButton)
            Me.m_pane = pane
            Me.m_button = button
        End Sub

        Public ReadOnly Property Button() As PaneButton
            Get
                Return Me.m_button
            End Get
        End Property

        Public ReadOnly Property Pane() As DockablePaneBase
            Get
                Return Me.m_pane
            End Get
        End Property

    End Class

    ''' <summary>
    ''' EventArgs class for events for which the event handler takes in a button and a pane.
    ''' </summary>
    Public Class CancelablePaneButtonEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        ''' <summary>
        ''' Same content as PaneButtonEventArgs, but derived from CancelEventArgs so a handler can
        ''' cancel.
        ''' </summary>
        Private m_button As PaneButton
        Private m_pane As DockablePaneBase

#Region "Constructor"

        Public Sub New(ByVal pane As DockablePaneBase, ByVal button As PaneButton)
            Me.m_pane = pane
            Me.m_button = button
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property Button() As PaneButton
            Get
                Return Me.m_button
            End Get
        End Property

        Public ReadOnly Property Pane() As DockablePaneBase
            Get
                Return Me.m_pane
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' EventArgs class for events whose event handler takes in a list of panes.
    ''' </summary>
    Public Class PanesEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' The array is stored by reference, not copied, so element changes made by the caller or
        ''' by a handler are visible to both.
        ''' </summary>
        Private m_panes As DockablePaneBase() = Nothing

#Region "Constructor"

        Public Sub New(ByVal panes() As DockablePaneBase)
            Me.m_panes = panes
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property Panes() As DockablePaneBase()
            Get
                ' Returns the same array instance on every call.
                Return Me.m_panes
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' EventArgs class for PanesClosing, PanesFloating event.
    ''' </summary>
    Public Class CancelablePanesEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        Private m_panes As DockablePaneBase() = Nothing

#Region "Constructor"

        Public Sub New(ByVal panes() As DockablePaneBase)
            Me.m_panes = panes
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property Panes() As DockablePaneBase()
            Get
                Return Me.m_panes
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' EventArgs class for PaneInitialized event.
    ''' </summary>
    Public Class InitializePaneEventArgs
        Inherits EventArgs

        Private m_pane As DockablePaneBase = Nothing
        Private m_createdAutomatically As Boolean = False

#Region "Constructor"

        ''' <summary>
        ''' Both values are stored exactly as the raiser passes them.
        ''' </summary>
        Public Sub New(ByVal pane As DockablePaneBase, ByVal createdAutomatically As Boolean)
            Me.m_pane = pane
            Me.m_createdAutomatically = createdAutomatically
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property Pane() As DockablePaneBase
            Get
                Return Me.m_pane
            End Get
        End Property

        Public ReadOnly Property CreatedAutomatically() As Boolean
            Get
                Return Me.m_createdAutomatically
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' EventArgs class for events fired before the docked location of a pane changes.
    ''' </summary>
    Public Class BeforeDockChangeEventArgs
        Inherits CancelablePaneEventArgs

        ''' <summary>
        ''' The location the pane would move to. The remaining fields describe the rest of the
        ''' proposed change.
        ''' </summary>
        Private newLocation As DockedLocation
        Private m_changeType As DockChangeType
        Private m_parent As DockableGroupPane
        Private m_newIndex As Integer

#Region "Constructor"

        Public Sub New(ByVal newLocation As DockedLocation, ByVal changeType As DockChangeType, ByVal parent As DockableGroupPane, ByVal newIndex As Integer, ByVal pane As DockablePaneBase)
            ' The pane goes to CancelablePaneEventArgs, which supplies Pane and Cancel. Only the
            ' change details are stored here.
            MyBase.New(pane)
            Me.newLocation = newLocation
            Me.m_changeType = changeType
            Me.m_parent = parent
            Me.m_newIndex = newIndex
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property NewDockedLocation() As DockedLocation
            Get
                Return Me.newLocation
            End Get
        End Property

        Public ReadOnly Property ChangeType() As DockChangeType
            Get
                Return Me.m_changeType
            End Get
        End Property

        Public ReadOnly Property Parent() As DockableGroupPane
            Get
                Return Me.m_parent
            End Get
        End Property

        ''' <summary>
        ''' Position within Parent as passed by the raiser. It is not range-checked here.
        ''' </summary>
        Public ReadOnly Property NewIndex() As Integer
            Get
                Return Me.m_newIndex
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Cancelable EventArgs class for events whose event handler takes in a <see cref="DockableControlPane"/> instance.
    ''' </summary>
    Public Class CancelableControlPaneEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        ''' <summary>
        ''' Pairs a DockableControlPane with the Cancel flag inherited from CancelEventArgs.
        ''' </summary>
        Private m_pane As DockableControlPane = Nothing

#Region "Constructor"

        Public Sub New(ByVal pane As DockableControlPane)
            Me.m_pane = pane
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property Pane() As DockableControlPane
            Get
                Return Me.m_pane
            End Get
        End Property

#End Region

    End Class

End Namespace
