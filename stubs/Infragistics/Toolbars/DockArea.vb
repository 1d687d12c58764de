' Stand-in for the control vendor's toolbar hosts and elements (Infragistics.Win.UltraWinToolbars), which are not in
' the code base: the dock area control docked to each edge of the form (its rows of toolbars; its element, the code
' base's UltraToolbarsDockAreaUIElement, draws them), the floating toolbar window, the element of one toolbar (its
' tools in a line) and the button element of a tool. Written from their callers in UltraWinToolbars.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>The control docked to an edge of the form that holds the docked toolbars in rows.</summary>
    <ToolboxItem(False)> _
    Public Class UltraToolbarsDockArea
        Inherits Control

        Private _manager As UltraToolbarsManager
        Private _dockedPosition As DockedPosition = DockedPosition.Floating
        Private ReadOnly _dockRows As New ArrayList()
        Private _element As UltraToolbarsDockAreaUIElement
        Private _ignoreNextMouseClick As Boolean

        Public Sub New()
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public Sub New(ByVal dock As DockStyle)
            Me.New()
            Me.Dock = dock
        End Sub

        ''' <summary>Docks the area to the edge of position.</summary>
        Friend Sub Initialize(ByVal position As DockedPosition)
            Me._dockedPosition = position
            Select Case position
                Case DockedPosition.Left : Me.Dock = DockStyle.Left
                Case DockedPosition.Right : Me.Dock = DockStyle.Right
                Case DockedPosition.Top : Me.Dock = DockStyle.Top
                Case DockedPosition.Bottom : Me.Dock = DockStyle.Bottom
            End Select
            If position = DockedPosition.Left OrElse position = DockedPosition.Right Then
                Me.Width = 0
            Else
                Me.Height = 0
            End If
        End Sub

        <Browsable(False)> _
        Public Property ToolbarsManager() As UltraToolbarsManager
            Get
                Return Me._manager
            End Get
            Set(ByVal value As UltraToolbarsManager)
                If value Is Me._manager Then Return
                Me._manager = value
                If Me._element IsNot Nothing Then Me._element.Dispose()
                Me._element = Nothing
                If value IsNot Nothing Then value.DockAreaInitialized(Me)
            End Set
        End Property

        Public Property DockedPosition() As DockedPosition
            Get
                Return Me._dockedPosition
            End Get
            Set(ByVal value As DockedPosition)
                Me.Initialize(value)
            End Set
        End Property

        Friend ReadOnly Property DockRows() As ArrayList
            Get
                Return Me._dockRows
            End Get
        End Property

        Friend ReadOnly Property ControlElement() As UltraToolbarsDockAreaUIElement
            Get
                If Me._element Is Nothing AndAlso Me._manager IsNot Nothing Then
                    Me._element = New UltraToolbarsDockAreaUIElement(Me, Me.Dock = DockStyle.None AndAlso Me._dockedPosition = DockedPosition.Floating AndAlso TypeOf Me.Parent Is PopupControlBase)
                End If
                Return Me._element
            End Get
        End Property

        Friend Property IgnoreNextMouseClick() As Boolean
            Get
                Return Me._ignoreNextMouseClick
            End Get
            Set(ByVal value As Boolean)
                Me._ignoreNextMouseClick = value
            End Set
        End Property

        Friend ReadOnly Property ToolbarCount() As Integer
            Get
                Dim count As Integer = 0
                For Each row As DockRow In Me._dockRows
                    count += row.Toolbars.Count
                Next
                Return count
            End Get
        End Property

        Friend Function GetToolbarAtIndex(ByVal index As Integer) As UltraToolbar
            For Each row As DockRow In Me._dockRows
                If index < row.Toolbars.Count Then Return DirectCast(row.Toolbars(index), UltraToolbar)
                index -= row.Toolbars.Count
            Next
            Return Nothing
        End Function

        ''' <summary>Puts toolbar in row at column (rows and columns past the end are added at the end); returns where it went.</summary>
        Friend Function AddToolbar(ByVal toolbar As UltraToolbar, ByVal row As Integer, ByVal column As Integer) As RowCol
            Me.RemoveToolbarFromRows(toolbar)
            If row < 0 Then row = 0
            If row >= Me._dockRows.Count Then
                Me._dockRows.Add(New DockRow(Me))
                row = Me._dockRows.Count - 1
            End If
            Dim dockRow As DockRow = DirectCast(Me._dockRows(row), DockRow)
            If column < 0 OrElse column > dockRow.Toolbars.Count Then column = dockRow.Toolbars.Count
            dockRow.Toolbars.Insert(column, toolbar)
            Me.RefreshDockAreaSize()
            Return New RowCol(row, column)
        End Function

        Friend Sub RemoveToolbar(ByVal toolbar As UltraToolbar)
            Me.RemoveToolbarFromRows(toolbar)
            Me.RefreshDockAreaSize()
        End Sub

        Private Sub RemoveToolbarFromRows(ByVal toolbar As UltraToolbar)
            For i As Integer = Me._dockRows.Count - 1 To 0 Step -1
                Dim row As DockRow = DirectCast(Me._dockRows(i), DockRow)
                row.Toolbars.Remove(toolbar)
                If row.Toolbars.Count = 0 Then Me._dockRows.RemoveAt(i)
            Next
        End Sub

        ''' <summary>Moves toolbar to row and column; exclusiveOnRow puts it on a new row of its own before row.</summary>
        Friend Sub RepositionToolbar(ByVal toolbar As UltraToolbar, ByVal row As Integer, ByVal column As Integer, ByVal exclusiveOnRow As Boolean)
            Me.RemoveToolbarFromRows(toolbar)
            Dim rowCol As RowCol
            If exclusiveOnRow Then
                If row < 0 Then row = 0
                If row > Me._dockRows.Count Then row = Me._dockRows.Count
                Dim newRow As New DockRow(Me)
                newRow.Toolbars.Add(toolbar)
                Me._dockRows.Insert(row, newRow)
                rowCol = New RowCol(row, 0)
                Me.RefreshDockAreaSize()
            Else
                rowCol = Me.AddToolbar(toolbar, row, column)
            End If
            toolbar.InternalSetDockedRow(rowCol.Row)
            toolbar.InternalSetDockedColumn(rowCol.Col)
        End Sub

        ''' <summary>The row under a screen point while a toolbar is dragged (isRelative: a new row between rows).</summary>
        Friend Function DockRowIndexFromDragPoint(ByVal screenPoint As Point, ByVal toolbar As UltraToolbar, ByVal currentRow As Integer, ByRef isRelative As Boolean) As Integer
            isRelative = False
            Dim pt As Point = Me.PointToClient(screenPoint)
            Dim vertical As Boolean = Me._dockedPosition = DockedPosition.Left OrElse Me._dockedPosition = DockedPosition.Right
            Dim offset As Integer = If(vertical, pt.X, pt.Y)
            Dim position As Integer = 0
            For i As Integer = 0 To Me._dockRows.Count - 1
                Dim row As DockRow = DirectCast(Me._dockRows(i), DockRow)
                Dim size As Integer = row.LogicalHeight + row.Padding
                If offset < position + size Then Return i
                position += size
            Next
            isRelative = True
            Return Me._dockRows.Count
        End Function

        Friend Function DockColumnIndexFromDragPoint(ByVal toolbar As UltraToolbar, ByVal screenPoint As Point, ByVal row As Integer, ByVal currentRow As Integer, ByVal currentColumn As Integer) As Integer
            If row < 0 OrElse row >= Me._dockRows.Count Then Return 0
            Dim pt As Point = Me.PointToClient(screenPoint)
            Dim vertical As Boolean = Me._dockedPosition = DockedPosition.Left OrElse Me._dockedPosition = DockedPosition.Right
            Dim offset As Integer = If(vertical, pt.Y, pt.X)
            Dim dockRow As DockRow = DirectCast(Me._dockRows(row), DockRow)
            Dim position As Integer = 0
            Dim column As Integer = 0
            For Each other As UltraToolbar In dockRow.Toolbars
                If other Is toolbar Then Continue For
                If offset < position + other.Width \ 2 Then Return column
                position += other.Width
                column += 1
            Next
            Return column
        End Function

        Friend Function IsDragOverPoint(ByVal screenPoint As Point, ByVal toolbar As UltraToolbar) As Boolean
            Dim rect As Rectangle = Me.RectangleToScreen(Me.ClientRectangle)
            rect.Inflate(8, 8)
            Return rect.Contains(screenPoint)
        End Function

        Friend Sub ClearLocationSnaphot()
        End Sub

        ''' <summary>Sizes the area to its rows: height for the top and bottom, width for the sides.</summary>
        Friend Sub RefreshDockAreaSize()
            If Me._dockedPosition = DockedPosition.Floating Then
                Me.DirtyChildElements()
                Return
            End If
            Dim total As Integer = 0
            For Each row As DockRow In Me._dockRows
                Dim height As Integer = row.LogicalHeight
                If height > 0 Then total += height + row.Padding
            Next
            If Me._dockedPosition = DockedPosition.Left OrElse Me._dockedPosition = DockedPosition.Right Then
                Me.Width = total
            Else
                Me.Height = total
            End If
            Me.DirtyChildElements()
        End Sub

        Friend Sub DirtyChildElements()
            Dim element As UltraToolbarsDockAreaUIElement = Me.ControlElement
            If element IsNot Nothing Then element.DirtyChildElements(True)
            Me.Invalidate()
        End Sub

        ''' <summary>Takes (or gives back) the controls of the control container tools on its toolbars.</summary>
        Friend Sub ReparentContainedControls(ByVal takeOwnership As Boolean)
            For Each row As DockRow In Me._dockRows
                For Each toolbar As UltraToolbar In row.Toolbars
                    Me.ReparentContainedControls(toolbar, takeOwnership)
                Next
            Next
        End Sub

        Friend Sub ReparentContainedControls(ByVal toolbar As UltraToolbar, ByVal takeOwnership As Boolean)
            For Each tool As ToolBase In toolbar.Tools
                If tool.IsControlContainer AndAlso tool.Control IsNot Nothing Then
                    If takeOwnership Then
                        tool.SetToolWithContainedControl(True, Me)
                    ElseIf tool.Control.Parent Is Me Then
                        tool.Control.Visible = False
                    End If
                End If
            Next
        End Sub

        ''' <summary>Draws a contained control's image (faded by opacity) where its tool is.</summary>
        Friend Sub DrawContainedControl(ByVal control As Control, ByVal graphics As Graphics, ByVal rect As Rectangle, ByVal invalidRect As Rectangle, ByVal opacity As Single)
            If control Is Nothing OrElse rect.Width <= 0 OrElse rect.Height <= 0 Then Return
            Using bitmap As New Bitmap(rect.Width, rect.Height)
                control.DrawToBitmap(bitmap, New Rectangle(Point.Empty, rect.Size))
                Dim matrix As New System.Drawing.Imaging.ColorMatrix()
                matrix.Matrix33 = opacity
                Using attributes As New System.Drawing.Imaging.ImageAttributes()
                    attributes.SetColorMatrix(matrix)
                    graphics.DrawImage(bitmap, rect, 0, 0, rect.Width, rect.Height, GraphicsUnit.Pixel, attributes)
                End Using
            End Using
        End Sub

        Friend ReadOnly Property DisplayNewToolbarButton() As Boolean
            Get
                Return Me._manager IsNot Nothing AndAlso Me._manager.Customizing AndAlso Me._manager.Site IsNot Nothing AndAlso Me._manager.Site.DesignMode AndAlso Me._dockedPosition = DockedPosition.Top
            End Get
        End Property

        Friend ReadOnly Property NewToolbarButtonSize() As Size
            Get
                Return New Size(ToolBase.DEFAULT_TOOL_WIDTH * 4, ToolBase.DEFAULT_TOOL_HEIGHT)
            End Get
        End Property

        Friend Sub ResolveNewToolbarButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                appearance.BackColor = SystemColors.Control
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
        End Sub

        Friend Sub OnBeginCustomizing()
            Me.RefreshDockAreaSize()
        End Sub

        Friend Sub OnEndCustomizing()
            Me.RefreshDockAreaSize()
        End Sub

        Friend Sub AccessibilityNotifyClientsInternal(ByVal accEvent As AccessibleEvents, ByVal childID As Integer)
            Me.AccessibilityNotifyClients(accEvent, childID)
        End Sub

        ''' <summary>The accessible object of the toolbar next to toolbar in direction navdir.</summary>
        Friend Function NavigateToolbar(ByVal toolbar As UltraToolbar, ByVal navdir As AccessibleNavigation) As AccessibleObject
            Dim index As Integer = -1
            For i As Integer = 0 To Me.ToolbarCount - 1
                If Me.GetToolbarAtIndex(i) Is toolbar Then index = i
            Next
            Select Case navdir
                Case AccessibleNavigation.Next, AccessibleNavigation.Right, AccessibleNavigation.Down
                    index += 1
                Case AccessibleNavigation.Previous, AccessibleNavigation.Left, AccessibleNavigation.Up
                    index -= 1
                Case AccessibleNavigation.FirstChild
                    index = 0
                Case AccessibleNavigation.LastChild
                    index = Me.ToolbarCount - 1
            End Select
            If index < 0 OrElse index >= Me.ToolbarCount Then Return Nothing
            Return Me.GetToolbarAtIndex(index).AccessibilityObject
        End Function

        ''' <summary>A key the editor of the tool being edited takes (Alt+Down drops a combo down) is left to its text
        ''' box: the form would take an arrow with Alt for a move to the next control.</summary>
        Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
            Dim tool As ToolBase = If(Me._manager Is Nothing, Nothing, Me._manager.ToolBeingEdited)
            If tool IsNot Nothing AndAlso tool.Editor IsNot Nothing AndAlso tool.Editor.IsInputKey(keyData) Then Return False
            Return MyBase.ProcessDialogKey(keyData)
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim element As UltraToolbarsDockAreaUIElement = Me.ControlElement
            If element Is Nothing Then
                MyBase.OnPaint(e)
                Return
            End If
            element.Rect = Me.ClientRectangle
            element.Draw(e.Graphics, e.ClipRectangle, False, AlphaBlendMode.Standard)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Dim element As UltraToolbarsDockAreaUIElement = Me.ControlElement
            If element IsNot Nothing Then element.DirtyChildElements(True)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Me._element IsNot Nothing Then
                Me._element.Dispose()
                Me._element = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>The window of a floating toolbar: a tool window holding a dock area with the toolbar.</summary>
    Public Class FloatingToolbarWindowBase
        Inherits Form

        Private ReadOnly _toolbar As UltraToolbar
        Private ReadOnly _dockArea As UltraToolbarsDockArea

        Public Sub New(ByVal toolbar As UltraToolbar)
            Me._toolbar = toolbar
            Me.FormBorderStyle = FormBorderStyle.None
            Me.ShowInTaskbar = False
            Me.StartPosition = FormStartPosition.Manual
            Me._dockArea = New UltraToolbarsDockArea()
            Me._dockArea.Initialize(DockedPosition.Floating)
            Me._dockArea.Dock = DockStyle.Fill
            Me._dockArea.ToolbarsManager = toolbar.ToolbarsManager
            Me.Controls.Add(Me._dockArea)
            Me.Text = toolbar.Text
        End Sub

        Public ReadOnly Property Toolbar() As UltraToolbar
            Get
                Return Me._toolbar
            End Get
        End Property

        Friend ReadOnly Property DockArea() As UltraToolbarsDockArea
            Get
                Return Me._dockArea
            End Get
        End Property

        Friend ReadOnly Property UIElement() As UIElement
            Get
                Return Me._dockArea.ControlElement
            End Get
        End Property

        Protected Overridable ReadOnly Property IsFullTrust() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>Sizes the window to the toolbar's floating size plus the caption.</summary>
        Friend Sub SetWindowSize()
            Dim size As Size = Me._toolbar.GetMetrics(Size.Empty, Size.Empty).Size
            Dim manager As UltraToolbarsManager = Me._toolbar.ToolbarsManager
            Dim caption As Integer = If(manager Is Nothing, 0, manager.FloatingToolbarCaptionHeight)
            Me.ClientSize = New Size(Math.Max(size.Width, 1), Math.Max(size.Height + caption, 1))
        End Sub

        ''' <summary>Shows the window without taking the focus from the form.</summary>
        Friend Sub ShowNoActivate()
            If Not Me.Visible Then
                Dim manager As UltraToolbarsManager = Me._toolbar.ToolbarsManager
                Dim owner As Form = Nothing
                If manager IsNot Nothing AndAlso manager.DockWithinContainer IsNot Nothing Then owner = manager.DockWithinContainer.FindForm()
                If owner IsNot Nothing Then Me.Owner = owner
                Me.Show()
            End If
        End Sub

        Protected Overrides ReadOnly Property ShowWithoutActivation() As Boolean
            Get
                Return True
            End Get
        End Property

        Friend Sub DirtyChildElements()
            Me._dockArea.DirtyChildElements()
        End Sub

        Friend Sub OnFloatingToolbarFadeTimer()
        End Sub

        Friend Sub ForwardMouseDownMessage(ByVal e As MouseEventArgs)
        End Sub

        Friend Sub ForwardMouseMoveMessage(ByVal e As MouseEventArgs)
        End Sub

        Friend Sub ForwardMouseUpMessage(ByVal e As MouseEventArgs)
        End Sub
    End Class

    ''' <summary>The element of one toolbar: its tools in a line (across, or down when docked to a side).</summary>
    Public Class ToolbarUIElement
        Inherits UIElement

        Private _toolbar As UltraToolbar
        Private ReadOnly _dockArea As UltraToolbarsDockArea

        Public Sub New(ByVal parent As UIElement, ByVal toolbar As UltraToolbar, ByVal dockArea As UltraToolbarsDockArea)
            MyBase.New(parent)
            Me._toolbar = toolbar
            Me._dockArea = dockArea
            Me.PrimaryContext = toolbar
        End Sub

        Friend Sub InitializeElement(ByVal toolbar As UltraToolbar)
            Me._toolbar = toolbar
            Me.PrimaryContext = toolbar
            Me.DirtyChildElements()
        End Sub

        Public ReadOnly Property Toolbar() As UltraToolbar
            Get
                Return Me._toolbar
            End Get
        End Property

        ''' <summary>Where the mouse is relative to the toolbar's element, for a drag.</summary>
        Friend Shared Function GetToolbarDragOffset(ByVal toolbar As UltraToolbar, ByVal element As UIElement, ByVal point As Point) As Point
            If element Is Nothing Then Return point
            Return New Point(point.X - element.Rect.X, point.Y - element.Rect.Y)
        End Function

        Friend Sub ProcessDoubleClick()
        End Sub

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                If Me._toolbar.IsMainMenuBar Then Return UIElementBorderStyle.None
                Return UIElementBorderStyle.RaisedSoft
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim manager As UltraToolbarsManager = Me._toolbar.ToolbarsManager
            If manager IsNot Nothing AndAlso Me._dockArea IsNot Nothing Then manager.ResolveDockAreaAppearance(Me._dockArea.DockedPosition, appearance, requestedProps)
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        ''' <summary>Lays the visible tools out one after the other; tools that do not fit are bumped to the overflow.</summary>
        Protected Overrides Sub PositionChildElements()
            Dim old As UIElementsCollection = Me.ChildElements
            Dim oldElements As New ArrayList()
            If old IsNot Nothing Then
                For Each element As UIElement In old
                    oldElements.Add(element)
                Next
            End If
            Me.ChildElements.Clear()

            Dim vertical As Boolean = Me._toolbar.IsVertical
            Dim rect As Rectangle = Me.RectInsideBorders
            Dim grabWidth As Integer = Me._toolbar.GrabHandleWidth
            If grabWidth > 0 Then
                Dim grab As New GrabHandleUIElement(Me, Me._toolbar, Me._dockArea)
                If vertical Then
                    grab.Rect = New Rectangle(rect.X, rect.Y, rect.Width, grabWidth)
                    rect.Y += grabWidth + UltraToolbar.GRABHANDLE_PADDING_AFTER
                    rect.Height -= grabWidth + UltraToolbar.GRABHANDLE_PADDING_AFTER
                Else
                    grab.Rect = New Rectangle(rect.X, rect.Y, grabWidth, rect.Height)
                    rect.X += grabWidth + UltraToolbar.GRABHANDLE_PADDING_AFTER
                    rect.Width -= grabWidth + UltraToolbar.GRABHANDLE_PADDING_AFTER
                End If
                Me.ChildElements.Add(grab)
            End If

            Dim offset As Integer = If(vertical, rect.Y, rect.X)
            Dim limit As Integer = If(vertical, rect.Bottom, rect.Right)
            For Each tool As ToolBase In Me._toolbar.Tools
                tool.BumpedFromToolbar = False
                If Not tool.VisibleResolved OrElse Not tool.IsVisibleOnToolbar(Me._toolbar) Then Continue For
                Dim size As Size = tool.CalculateLogicalSizeOfToolInstance()
                Dim length As Integer = If(vertical, size.Height, size.Width)
                If tool.SpringResolved Then length += tool.SpringWidth
                If tool.IsFirstInGroupResolved AndAlso offset > If(vertical, rect.Y, rect.X) Then offset += 6
                If offset + length > limit AndAlso Not Me._toolbar.IsMainMenuBar Then
                    tool.BumpedFromToolbar = True
                    Continue For
                End If
                Dim previous As UIElement = Nothing
                For Each candidate As UIElement In oldElements
                    If candidate.PrimaryContext Is tool Then
                        previous = candidate
                        Exit For
                    End If
                Next
                If previous IsNot Nothing Then oldElements.Remove(previous)
                Dim element As UIElement = tool.GetToolbarUIElement(Me, previous, tool.DrawAsActive, tool.IsPressed)
                If element Is Nothing Then Continue For
                If vertical Then
                    element.Rect = New Rectangle(rect.X, offset, rect.Width, length)
                Else
                    element.Rect = New Rectangle(offset, rect.Y, length, rect.Height)
                End If
                Me.ChildElements.Add(element)
                offset += length
            Next
        End Sub
    End Class

    ''' <summary>The button element of a tool on a toolbar: the tool's image and/or caption; a click clicks the tool.</summary>
    Public Class ButtonToolUIElement
        Inherits ImageAndTextButtonUIElement

        Private _tool As ToolBase

        Public Sub New(ByVal parent As UIElement, ByVal tool As ToolBase, ByVal buttonType As UIElementButtonType)
            MyBase.New(parent, buttonType)
            Me.InitializeElement(tool)
        End Sub

        ''' <summary>Shows tool: its caption when the instance shows text, its image when it shows one.</summary>
        Friend Sub InitializeElement(ByVal tool As ToolBase)
            Me._tool = tool
            Me.PrimaryContext = tool
            Me.Text = If(tool.InstanceDisplaysText, tool.CaptionResolved, String.Empty)
            Me.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show
            Me.Vertical = tool.IsVertical
            If tool.InstanceDisplaysImage Then
                Me.Image = tool.GetResolvedImage()
                Me.ScaledImageSize = tool.ImageSizeToolbarResolved
            Else
                Me.Image = Nothing
            End If
            Dim stateButton As StateButtonTool = TryCast(tool, StateButtonTool)
            If stateButton IsNot Nothing Then Me.InitializeCheckState(stateButton.Checked)
        End Sub

        Public ReadOnly Property Tool() As ToolBase
            Get
                Return Me._tool
            End Get
        End Property

        Friend Sub InitializeCheckState(ByVal isChecked As Boolean)
            Me.CheckState = If(isChecked, CheckState.Checked, CheckState.Unchecked)
        End Sub

        Friend Sub ClearMouseOver()
            Me.ResetButtonState()
        End Sub

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me._tool.ResolveAppearance(appearance, requestedProps, Me._tool.DrawAsActive, Me._tool.IsPressed OrElse Me.IsMouseDownAndOver)
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        ''' <summary>A click clicks the tool (ToolClick), unless customizing or the tool is disabled.</summary>
        Protected Overrides Sub OnClick()
            MyBase.OnClick()
            Dim manager As UltraToolbarsManager = Me._tool.ToolbarsManagerInControl
            If manager Is Nothing OrElse manager.Customizing OrElse Not Me._tool.EnabledResolved Then Return
            Me._tool.IncrementClickCount()
            Me._tool.OnToolClick()
            Me.InitializeElement(Me._tool)
        End Sub

        ''' <summary>The mouse on the button shows its tool's tip (not while customizing); leaving hides it.</summary>
        Protected Overrides Sub OnMouseEnter()
            Dim manager As UltraToolbarsManager = Me._tool.ToolbarsManagerInControl
            If manager IsNot Nothing AndAlso Not manager.Customizing Then Me._tool.DisplayToolTip()
            MyBase.OnMouseEnter()
        End Sub

        Protected Overrides Sub OnMouseLeave()
            Me._tool.HideToolTip()
            MyBase.OnMouseLeave()
        End Sub
    End Class

    ''' <summary>The check mark drawn on a menu item of a checked state button.</summary>
    Public Class CheckMarkUIElement
        Inherits UIElement

        Private ReadOnly _manager As UltraToolbarsManager

        Private _drawAsActive As Boolean

        Public Sub New(ByVal parent As UIElement, ByVal manager As UltraToolbarsManager)
            MyBase.New(parent)
            Me._manager = manager
        End Sub

        Friend Sub Initialize(ByVal drawAsActive As Boolean)
            Me._drawAsActive = drawAsActive
        End Sub

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            Dim rect As Rectangle = Me.RectInsideBorders
            If rect.Width < 4 OrElse rect.Height < 4 Then Return
            Dim points As Point() = { _
                New Point(rect.Left + rect.Width \ 4, rect.Top + rect.Height \ 2), _
                New Point(rect.Left + rect.Width \ 2 - 1, rect.Bottom - rect.Height \ 4), _
                New Point(rect.Right - rect.Width \ 5, rect.Top + rect.Height \ 4)}
            Using pen As New Pen(SystemColors.MenuText, 2)
                drawParams.Graphics.DrawLines(pen, points)
            End Using
        End Sub
    End Class

End Namespace
