' Stand-in for the control vendor's WindowDockingArea (Infragistics.Win.UltraWinDock), which is not in the code base:
' the control that shows one dock area pane, docked to an edge of the host (or filling a floating window), with a
' splitter bar on its inner edge. Written from the callers in UltraWinDock; the panes inside are laid out by the
' code base's own PaneUIElement and PaneControlAreaUIElement.

Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinDock

    <ToolboxItem(False)> _
    Public Class WindowDockingArea
        Inherits DockControlBase
        Implements IDockingArea, IDockAreaContainer

        Private _dockAreaPane As DockAreaPane
        Private _controlElement As WindowDockingAreaUIElement

        Public Sub New()
            Me.SetStyle(ControlStyles.Selectable, False)
        End Sub

        ''' <summary>The dock area pane shown (set by the manager when it creates or reuses the area).</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property DockAreaPane() As DockAreaPane
            Get
                Return Me._dockAreaPane
            End Get
            Set(ByVal value As DockAreaPane)
                If Me._dockAreaPane Is value Then Return
                If Me._dockAreaPane IsNot Nothing Then RemoveHandler Me._dockAreaPane.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me._dockAreaPane = value
                If value IsNot Nothing Then AddHandler value.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                If Me._controlElement IsNot Nothing Then Me._controlElement.DirtyChildElements(True)
            End Set
        End Property

        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                If Me._controlElement Is Nothing AndAlso TypeOf Me.Owner Is UltraDockManager Then
                    Me._controlElement = New WindowDockingAreaUIElement(Me, CType(Me.Owner, UltraDockManager))
                End If
                Return Me._controlElement
            End Get
        End Property

        ''' <summary>The width of the splitter bar on the area's inner edge (none when floating or filling).</summary>
        Friend ReadOnly Property SplitterWidth() As Integer
            Get
                Dim manager As UltraDockManager = TryCast(Me.Owner, UltraDockManager)
                If manager Is Nothing OrElse Me._dockAreaPane Is Nothing Then Return 0
                Select Case Me.Dock
                    Case DockStyle.Left, DockStyle.Right, DockStyle.Top, DockStyle.Bottom
                        Return manager.SplitterBarWidth
                End Select
                Return 0
            End Get
        End Property

        ''' <summary>The pane's part of the client area: all of it but the splitter bar.</summary>
        Friend ReadOnly Property PaneRect() As Rectangle
            Get
                Dim rect As Rectangle = Me.ClientRectangle
                Dim width As Integer = Me.SplitterWidth
                Select Case Me.Dock
                    Case DockStyle.Left
                        rect.Width -= width
                    Case DockStyle.Right
                        rect.X += width
                        rect.Width -= width
                    Case DockStyle.Top
                        rect.Height -= width
                    Case DockStyle.Bottom
                        rect.Y += width
                        rect.Height -= width
                End Select
                Return rect
            End Get
        End Property

        ''' <summary>The pane's size changed: the area takes it, with the splitter bar added across the docked edge.</summary>
        Friend Sub UpdateSize(ByVal size As Size) Implements IDockAreaContainer.UpdateSize
            Dim width As Integer = Me.SplitterWidth
            Select Case Me.Dock
                Case DockStyle.Left, DockStyle.Right
                    Me.Width = size.Width + width
                Case DockStyle.Top, DockStyle.Bottom
                    Me.Height = size.Height + width
                Case DockStyle.None
                    Me.Size = size
            End Select
        End Sub

        ''' <summary>Gives the displayed size back to the dock area pane.</summary>
        Friend Sub SynchronizePaneDisplaySize()
            If Me._dockAreaPane Is Nothing Then Return
            Dim rect As Rectangle = Me.PaneRect
            Me._dockAreaPane.InternalProcessPaneSize(False, Me._dockAreaPane.Size, rect.Size)
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            If Me._controlElement IsNot Nothing Then Me._controlElement.DirtyChildElements(True)
        End Sub

        Private ReadOnly Property PriorityLevel() As Integer Implements IDockingArea.PriorityLevel
            Get
                ' Dock areas earlier in the manager's list dock further out.
                Dim manager As UltraDockManager = TryCast(Me.Owner, UltraDockManager)
                If manager Is Nothing OrElse Me._dockAreaPane Is Nothing Then Return DockingAreaManager.PRIORITY_LEVEL_DOCKED_WINDOW
                Return DockingAreaManager.PRIORITY_LEVEL_DOCKED_WINDOW - manager.DockAreas.IndexOf(Me._dockAreaPane)
            End Get
        End Property
    End Class

    ''' <summary>The main element of a docking area: the dock area pane's element and the splitter bar.</summary>
    Public Class WindowDockingAreaUIElement
        Inherits ControlUIElementBase

        Private _paneElement As PaneUIElement
        Private _splitterElement As WindowDockingAreaSplitterUIElement

        Public Sub New(ByVal control As WindowDockingArea, ByVal manager As UltraDockManager)
            MyBase.New(control, manager)
        End Sub

        Friend ReadOnly Property DockingArea() As WindowDockingArea
            Get
                Return TryCast(Me.Control, WindowDockingArea)
            End Get
        End Property

        Protected Overrides Sub PositionChildElements()
            Me.ChildElements.Clear()
            Dim area As WindowDockingArea = Me.DockingArea
            If area Is Nothing OrElse area.DockAreaPane Is Nothing Then Return
            Dim rect As Rectangle = area.PaneRect
            If rect.Width <= 0 OrElse rect.Height <= 0 Then
                area.DockAreaPane.HideControls()
                Return
            End If
            If Me._paneElement Is Nothing Then Me._paneElement = New PaneUIElement(Me)
            Me._paneElement.Rect = rect
            Me._paneElement.Initialize(area.DockAreaPane)
            Me.ChildElements.Add(Me._paneElement)

            Dim width As Integer = area.SplitterWidth
            If width > 0 Then
                Dim vertical As Boolean = area.Dock = DockStyle.Left OrElse area.Dock = DockStyle.Right
                If Me._splitterElement Is Nothing OrElse Me._splitterElement.IsVerticalSplitterBar <> vertical Then
                    Me._splitterElement = New WindowDockingAreaSplitterUIElement(Me, vertical)
                End If
                Dim client As Rectangle = area.ClientRectangle
                Select Case area.Dock
                    Case DockStyle.Left
                        Me._splitterElement.Rect = New Rectangle(client.Right - width, client.Y, width, client.Height)
                    Case DockStyle.Right
                        Me._splitterElement.Rect = New Rectangle(client.X, client.Y, width, client.Height)
                    Case DockStyle.Top
                        Me._splitterElement.Rect = New Rectangle(client.X, client.Bottom - width, client.Width, width)
                    Case Else
                        Me._splitterElement.Rect = New Rectangle(client.X, client.Y, client.Width, width)
                End Select
                Me.ChildElements.Add(Me._splitterElement)
            End If
        End Sub
    End Class

    ''' <summary>The splitter bar on a docking area's inner edge: dragging it resizes the dock area pane.</summary>
    Public Class WindowDockingAreaSplitterUIElement
        Inherits PaneSplitterUIElementBase

        Public Sub New(ByVal parent As UIElement, ByVal verticalSplit As Boolean)
            MyBase.New(parent, verticalSplit)
        End Sub

        Private ReadOnly Property DockingArea() As WindowDockingArea
            Get
                Return TryCast(Me.Control, WindowDockingArea)
            End Get
        End Property

        Protected Overrides ReadOnly Property Panes() As DockablePaneBase()
            Get
                Dim area As WindowDockingArea = Me.DockingArea
                If area Is Nothing OrElse area.DockAreaPane Is Nothing Then Return Nothing
                Return New DockablePaneBase() {area.DockAreaPane}
            End Get
        End Property

        ''' <summary>Moves the inner edge: the dock area pane grows or shrinks by the delta toward the client area.</summary>
        Public Overrides Sub ApplyAdjustment(ByVal delta As Point)
            Dim area As WindowDockingArea = Me.DockingArea
            If area IsNot Nothing AndAlso area.DockAreaPane IsNot Nothing Then
                Dim size As Size = area.DockAreaPane.Size
                Select Case area.Dock
                    Case DockStyle.Left
                        size.Width += delta.X
                    Case DockStyle.Right
                        size.Width -= delta.X
                    Case DockStyle.Top
                        size.Height += delta.Y
                    Case DockStyle.Bottom
                        size.Height -= delta.Y
                End Select
                area.DockAreaPane.Size = New Size(Math.Max(1, size.Width), Math.Max(1, size.Height))
            End If
            MyBase.ApplyAdjustment(delta)
        End Sub
    End Class

End Namespace
