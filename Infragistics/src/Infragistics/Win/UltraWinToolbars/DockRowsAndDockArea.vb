' Lays out and handles input for the toolbars docked along one edge of a dock area, and supplies
' that area's design-time behavior. DockRow holds one row of toolbars and reports the row's
' height, padding and visible width. UltraToolbarsDockAreaUIElement walks the area's rows,
' stacking them inward from the docked edge and reusing child elements from the previous layout;
' it also tracks a toolbar drag from OnDragToolbarBegin until mouse up, lost capture or transfer
' to another dock area. RowCol and ToolbarLocation are read-only row/column records, and
' DockedRowColSortComparer orders toolbars by docked row and then by column.
' UltraToolbarsDockAreaDesigner locks the area in the designer, forwards its default action to the
' manager's designer and strips dock areas out of selections.
Option Strict On
Option Explicit On
Option Infer Off

#Region "Imports"

Imports System
Imports System.Drawing
Imports System.Collections
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Design


#End Region ' Imports

Namespace Infragistics.Win.UltraWinToolbars

#Region "DockRow"

    ''' <summary>
    ''' One row of toolbars in a dock area. The list is untyped, so every member TryCasts each entry
    ''' and skips entries that are not UltraToolbar.
    ''' </summary>
    Friend Class DockRow
        ''' <summary>
        ''' Holds the row's toolbars in order; the initial capacity of 5 only presizes the list.
        ''' </summary>
        Private toolbarList As New System.Collections.ArrayList(5)

        ''' <summary>
        ''' Owning dock area, used by Padding to reach the manager's toolbar settings.
        ''' </summary>
        Private toolbarsDockArea As UltraToolbarsDockArea = Nothing

        Friend Sub New(ByVal toolbarsDockArea As UltraToolbarsDockArea)
            Me.toolbarsDockArea = toolbarsDockArea
        End Sub

#Region "LogicalHeight"

        ''' <summary>
        ''' The row's thickness across the docked edge, which is the height of its tallest visible
        ''' toolbar. It is 0 for an empty row or one whose toolbars are all hidden, and
        ''' PositionChildElements skips such rows entirely. Example: heights 22, 26 (hidden) and 24
        ''' give 24.
        ''' </summary>
        Friend ReadOnly Property LogicalHeight() As Integer
            Get
                Try
                    ' The Finally block pairs this with EndGraphicsCaching, so the cache is
                    ' released even if reading a toolbar's Height throws.
                    DrawUtility.BeginGraphicsCaching()

                    'calculate the max height of the visible toolbars
                    Dim nHeight As Integer = 0

                    For Each toolbar As Object In toolbarList

                        Dim tool As UltraToolbar = TryCast(toolbar, UltraToolbar)

                        If Not tool Is Nothing Then

                            ' only display visible toolbars
                            If tool.VisibleResolved = False Then
                                Continue For
                            End If

                            ' Keeps the running maximum, so the order of toolbars in the list does
                            ' not matter.
                            nHeight = Math.Max(nHeight, tool.Height)
                        End If

                    Next toolbar

                    Return nHeight

                Finally
                    DrawUtility.EndGraphicsCaching()
                End Try
            End Get

        End Property


#End Region ' LogicalHeight

        ''' <summary>
        ''' Extra pixels around a row, chosen by the docked border style: 0 for the four inset and
        ''' raised styles, 2 for None, and 1 for any other explicit style. Default gives 2 under the
        ''' XP, 2003 or VS2005 style and 0 otherwise. PositionChildElements insets each toolbar by
        ''' half of this (integer division, so 1 gives 0) and steps between rows by the full or half
        ''' amount.
        ''' </summary>
        Friend ReadOnly Property Padding() As Integer
            Get
                Dim settings As ToolbarSettings = toolbarsDockArea.ToolbarsManager.ToolbarSettings

                Select Case settings.BorderStyleDocked
                    Case UIElementBorderStyle.Inset, UIElementBorderStyle.Raised, UIElementBorderStyle.InsetSoft, UIElementBorderStyle.RaisedSoft
                        Return 0
                    Case UIElementBorderStyle.None
                        Return 2
                    Case UIElementBorderStyle.Default
                        If toolbarsDockArea.ToolbarsManager.IsXpOr2003OrVS2005Style Then
                            Return 2
                        End If
                        Return 0
                    Case Else
                        Return 1
                End Select
            End Get

        End Property

        ''' <summary>
        ''' Returns the row's own list rather than a copy, so callers that add or remove entries
        ''' change the row itself.
        ''' </summary>
        Friend ReadOnly Property Toolbars() As System.Collections.ArrayList
            Get
                Return toolbarList
            End Get
        End Property

        ''' <summary>
        ''' Sum of the widths of the visible toolbars in the row. Example: widths 100, 80 and 50
        ''' (hidden) give 180. An empty row gives 0.
        ''' </summary>
        Friend ReadOnly Property TotalToolbarWidth() As Integer
            Get
                Dim width As Integer = 0

                For Each toolbar As Object In toolbarList

                    Dim tool As UltraToolbar = TryCast(toolbar, UltraToolbar)

                    If Not tool Is Nothing Then
                        If tool.VisibleResolved Then
                            width += tool.Width
                        End If
                    End If

                Next toolbar

                Return width
            End Get

        End Property

        ''' <summary>
        ''' Gives toolbar i the width of its slot, positions(i + 1) - positions(i), so positions
        ''' needs one more entry than the list has. Example: {0, 120, 200} gives widths 120 and 80.
        ''' Index i counts every list entry, including entries that are skipped.
        ''' </summary>
        Private Sub AdjustToolbarsBasedOnNewPositions(ByVal positions() As Integer)
            For i As Integer = 0 To toolbarList.Count - 1
                Dim toolbar As UltraToolbar = TryCast(toolbarList(i), UltraToolbar)

                If Not toolbar Is Nothing Then
                    toolbar.AdjustToolWidths(positions(i + 1) - positions(i))
                End If
            Next i

        End Sub
    End Class

#End Region ' DockRow

#Region "RowCol structure"


    ''' <summary>
    ''' Read-only row/column pair. Sequential layout keeps rowIndex ahead of colIndex in memory, and
    ''' the parameterless default value is row 0, column 0.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure RowCol
        Friend Sub New(ByVal row As Integer, ByVal col As Integer)
            Me.rowIndex = row
            Me.colIndex = col
        End Sub

        Friend ReadOnly Property Row() As Integer
            Get
                Return Me.rowIndex
            End Get

        End Property

        Friend ReadOnly Property Col() As Integer
            Get
                Return Me.colIndex
            End Get

        End Property


        Private rowIndex As Integer
        Private colIndex As Integer
    End Structure


#End Region ' RowCol structure

#Region "ToolbarLocation class"
    ''' <summary>
    ''' Records a toolbar together with its row, its column and the bounds it had when the record
    ''' was made. Nothing can change these values after construction.
    ''' </summary>
    Friend Class ToolbarLocation
        ''' <summary>
        ''' The rectangle is a structure, so the stored bounds are a copy and later changes to the
        ''' caller's rectangle do not affect them.
        ''' </summary>
        Friend Sub New(ByVal row As Integer, ByVal col As Integer, ByVal toolbar As UltraToolbar, ByVal originalRect As System.Drawing.Rectangle)
            Me.rowIndex = row
            Me.colIndex = col
            Me.locatedToolbar = toolbar
            Me.originalBounds = originalRect
        End Sub

        Friend ReadOnly Property Row() As Integer
            Get
                Return Me.rowIndex
            End Get

        End Property

        Friend ReadOnly Property Col() As Integer
            Get
                Return Me.colIndex
            End Get

        End Property

        Friend ReadOnly Property Toolbar() As UltraToolbar
            Get
                Return Me.locatedToolbar
            End Get

        End Property

        Friend ReadOnly Property OriginalRect() As System.Drawing.Rectangle
            Get
                Return Me.originalBounds
            End Get

        End Property


        Private rowIndex As Integer
        Private colIndex As Integer
        Private locatedToolbar As UltraToolbar
        Private originalBounds As System.Drawing.Rectangle
    End Class
#End Region ' ToolbarLocation class

#Region "DockedRowColSortComparer class"
    ''' <summary>
    ''' Orders toolbars by DockedRow and then by DockedColumn, for use with ArrayList.Sort. Example:
    ''' (row 1, col 3) sorts before (2, 0) and after (1, 1), and equal row and column compare as 0.
    ''' </summary>
    Friend Class DockedRowColSortComparer
        Implements IComparer

        ''' <summary>
        ''' Declared Private, so it can only be reached through the IComparer interface, as Sort
        ''' calls it.
        ''' </summary>
        Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim xToolbar As UltraToolbar = TryCast(x, UltraToolbar)
            Dim yToolbar As UltraToolbar = TryCast(y, UltraToolbar)

            If xToolbar.DockedRow < yToolbar.DockedRow Then
                Return -1
            End If
            If xToolbar.DockedRow > yToolbar.DockedRow Then
                Return 1
            End If

            ' If the tools have the same docked row, sort them by docked column
            If xToolbar.DockedColumn < yToolbar.DockedColumn Then
                Return -1
            End If
            If xToolbar.DockedColumn > yToolbar.DockedColumn Then
                Return 1
            End If

            Return 0

        End Function

    End Class
#End Region ' DockedRowColSortComparer class
End Namespace

#Region "UltraToolbarsDockAreaDesigner"

Namespace Infragistics.Win.UltraWinToolbars.Design
    ''' <summary>
    ''' Design-time behavior for a dock area: it cannot be moved or sized, and its selection and
    ''' default action are redirected to the toolbars manager.
    ''' </summary>
    Public Class UltraToolbarsDockAreaDesigner
        Inherits UltraControlDesigner

#Region "AllowContextMenu"

        ''' <summary>
        ''' Turns off the designer context menu while the manager is in customize mode. It stays on
        ''' when there is no dock area or no manager.
        ''' </summary>
        Public Overrides ReadOnly Property AllowContextMenu() As Boolean
            Get
                Dim area As UltraToolbarsDockArea = TryCast(Me.Control, UltraToolbarsDockArea)

                If Not area Is Nothing _
                    AndAlso Not area.ToolbarsManager Is Nothing _
                    AndAlso area.ToolbarsManager.Customizing Then
                    Return False
                End If

                Return True
            End Get

        End Property

#End Region ' AllowContextMenu

#Region "DockArea"
        ''' <summary>
        ''' Nothing when the designed control is not a dock area, which makes ToolbarsManager fall
        ''' back to the component itself.
        ''' </summary>
        Public ReadOnly Property DockArea() As UltraToolbarsDockArea
            Get
                Return TryCast(Me.Control, UltraToolbarsDockArea)
            End Get
        End Property
#End Region 'DockArea

#Region "DoDefaultAction"

        ''' <summary>
        ''' Forwards the default action to the designer of the dock area's manager, found through
        ''' the manager's DesignerHost. The base action runs only when the area, its manager, the
        ''' host or that designer is missing.
        ''' </summary>
        Public Overrides Sub DoDefaultAction()
            Dim area As UltraToolbarsDockArea = CType(Me.Component, UltraToolbarsDockArea)

            If Not area Is Nothing _
                AndAlso Not area.ToolbarsManager Is Nothing _
                AndAlso Not area.ToolbarsManager.DesignerHost Is Nothing Then
                Dim designer As System.ComponentModel.Design.IDesigner = area.ToolbarsManager.DesignerHost.GetDesigner(area.ToolbarsManager)
                If Not designer Is Nothing Then
                    designer.DoDefaultAction()
                    Return
                End If
            End If

            MyBase.DoDefaultAction()
        End Sub

#End Region ' DoDefaultAction

#Region "ToolbarsManager"

        ''' <summary>
        ''' Prefers the dock area's manager and otherwise treats the designed component itself as
        ''' the manager. The result is Nothing when neither applies.
        ''' </summary>
        Public ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
                If Not Me.DockArea Is Nothing Then
                    Return Me.DockArea.ToolbarsManager
                End If

                Return TryCast(Me.Component, UltraToolbarsManager)
            End Get
        End Property

#End Region ' ToolbarsManager

#Region "SelectionRules"

        ''' <summary>
        ''' Locked stops the dock area from being dragged or resized on the design surface.
        ''' </summary>
        Public Overrides ReadOnly Property SelectionRules() As System.Windows.Forms.Design.SelectionRules
            Get
                Return System.Windows.Forms.Design.SelectionRules.Locked
            End Get
        End Property

#End Region ' SelectionRules

#Region "Initialize"
        ''' <summary>
        ''' Subscribes to selection changes so that OnSelectionChanging can rewrite any selection
        ''' that includes a dock area. Dispose removes the same handler.
        ''' </summary>
        Public Overrides Sub Initialize(ByVal component As System.ComponentModel.IComponent)
            MyBase.Initialize(component)

            Dim selSvc As System.ComponentModel.Design.ISelectionService = CType(MyBase.GetService(GetType(System.ComponentModel.Design.ISelectionService)), _
                System.ComponentModel.Design.ISelectionService)

            If Not selSvc Is Nothing Then
                AddHandler selSvc.SelectionChanged, AddressOf Me.OnSelectionChanging

            End If
        End Sub
#End Region 'Initialize

#Region "Dispose"
        ''' <summary>
        ''' Mirrors Initialize, looking the service up again so the handler is removed before the
        ''' base designer is disposed.
        ''' </summary>
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            Dim selSvc As System.ComponentModel.Design.ISelectionService = CType(MyBase.GetService(GetType(System.ComponentModel.Design.ISelectionService)) _
                , System.ComponentModel.Design.ISelectionService)

            If Not selSvc Is Nothing Then
                RemoveHandler selSvc.SelectionChanged, AddressOf Me.OnSelectionChanging
            End If

            MyBase.Dispose(disposing)
        End Sub
#End Region 'Dispose

#Region "DefaultSelection"
        ''' <summary>
        ''' Picks a component to select instead of the dock area: the area's manager, otherwise the
        ''' first component in the site's container, otherwise the form holding the control.
        ''' </summary>
        Private ReadOnly Property DefaultSelection() As System.ComponentModel.Component
            Get
                Dim area As UltraToolbarsDockArea = TryCast(Me.Control, UltraToolbarsDockArea)

                If Not area Is Nothing Then
                    If Not area.ToolbarsManager Is Nothing Then
                        Return area.ToolbarsManager
                    End If
                End If

                If Not Me.Component.Site Is Nothing AndAlso _
                    Not Me.Component.Site.Container Is Nothing AndAlso Me.Component.Site.Container.Components.Count > 0 Then
                    ' The Count > 0 check guarantees that this MoveNext succeeds, so Current is
                    ' the first component the container enumerates.
                    Dim enumerator As System.Collections.IEnumerator = Me.Component.Site.Container.Components.GetEnumerator()
                    enumerator.MoveNext()
                    Return TryCast(enumerator.Current, System.ComponentModel.Component)
                End If

                ' Last fallback when there is no manager and no populated container.
                Return Me.Control.FindForm()
            End Get
        End Property
#End Region 'DefaultSelection

#Region "OnSelectionChanging"

        ''' <summary>
        ''' Applies only when the manager docks within a container. It removes every dock area from
        ''' the current selection and selects the manager instead if nothing else remains. Example:
        ''' {dockArea, button1} becomes {button1}, and {dockArea} alone becomes {manager}. The
        ''' Replace call raises SelectionChanged again, but the new set holds no dock area, so that
        ''' second pass returns at the haveDockArea check.
        ''' </summary>
        Private Sub OnSelectionChanging(ByVal sender As Object, ByVal e As EventArgs)
            If Me.ToolbarsManager Is Nothing OrElse Me.ToolbarsManager.DockWithinContainer Is Nothing Then
                Return
            End If

            Dim selectionService As System.ComponentModel.Design.ISelectionService = TryCast(Me.GetService(GetType(System.ComponentModel.Design.ISelectionService)), System.ComponentModel.Design.ISelectionService)

            Dim selectedObjects As System.Collections.ICollection = selectionService.GetSelectedComponents()

            ' A dockarea cannot be selected with any other components if
            ' dockwithincontainer is set.
            '
            Dim haveDockArea As Boolean = False
            Dim manager As UltraToolbarsManager = Nothing
            ' Stops at the first dock area that has a manager. If none of them has one,
            ' haveDockArea is still True and manager stays Nothing.
            For Each obj As Object In selectedObjects
                Dim area As UltraToolbarsDockArea = TryCast(obj, UltraToolbarsDockArea)

                If Not area Is Nothing Then
                    haveDockArea = True
                    manager = area.ToolbarsManager

                    If Not manager Is Nothing Then
                        Exit For
                    End If
                End If
            Next obj

            If Not haveDockArea Then
                Return
            End If

            ' Works on a copy so the removals do not touch the collection the selection service
            ' returned.
            Dim comps As ArrayList = New ArrayList(selectedObjects)
            Dim i As Integer
            ' Walks backward so that RemoveAt never shifts an element that has not been visited
            ' yet.
            For i = comps.Count - 1 To 0 Step -1
                If TypeOf comps(i) Is UltraToolbarsDockArea Then
                    comps.RemoveAt(i)
                End If
            Next i

            ' if there are no other components selected (for whatever reason)
            ' add the manager back into the list
            If comps.Count = 0 Then
                ' Falls back to this designer's manager, which the check at the top of the method
                ' has already found non-null.
                If manager Is Nothing Then
                    manager = Me.ToolbarsManager
                End If

                comps.Add(manager)
            End If

            ' Replace the current set of selected components rather than adding
            ' to the existing selection.
            selectionService.SetSelectedComponents(comps, System.ComponentModel.Design.SelectionTypes.Replace)

        End Sub 'OnSelectionChanging

#End Region 'OnSelectionChanging

    End Class
End Namespace

#End Region ' UltraToolbarsDockAreaDesigner

#Region "UltraToolbarsDockAreaUIElement"

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>
    ''' Root UI element of a dock area. It lays out one toolbar element per visible toolbar,
    ''' resolves the area's appearance and carries toolbar drags and the right-click toolbar list.
    ''' </summary>
    Public Class UltraToolbarsDockAreaUIElement
        Inherits ControlUIElementBase

        'Save typed reference to avoid having to cast the Control 
        'every time
        '
        Private toolbarsDockArea As UltraToolbarsDockArea = Nothing
        ''' <summary>
        ''' Toolbar whose drag this element is tracking. OnDragToolbarBegin sets it; mouse up, lost
        ''' capture and transfer clear it, and so does a mouse move once the manager stops reporting
        ''' the toolbar as dragged.
        ''' </summary>
        Private toolbarBeingDragged As UltraToolbar = Nothing

        ''' <summary>
        ''' Set once by the constructor and exposed through IsPopupArea.
        ''' </summary>
        Private popupArea As Boolean = False

        Friend Sub New(ByVal toolbarsDockArea As UltraToolbarsDockArea, ByVal isPopupArea As Boolean)
            MyBase.New(toolbarsDockArea, toolbarsDockArea.ToolbarsManager)

            Me.toolbarsDockArea = toolbarsDockArea
            Me.popupArea = isPopupArea
        End Sub

        Protected Overloads Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
            MyBase.DrawBackColor(drawParams)
        End Sub

        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                Return UIElementBorderStyle.None
            End Get
        End Property

        ''' <summary>
        ''' Initial size of the child element array; child elements grow beyond it as needed.
        ''' </summary>
        Protected Overrides ReadOnly Property ChildElementArrayCapacity() As Integer
            Get
                Return 5
            End Get
        End Property

#Region "InitAppearance"

        ''' <summary>
        ''' Chooses how the appearance is resolved from where the area sits. Inside a
        ''' PopupMenuControl it uses the popup appearance of that menu's tearaway tool; when docked
        ''' to an edge it uses that edge's dock area appearance; when floating it uses the manager's
        ''' general appearance.
        ''' </summary>
        Protected Overloads Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' If we don't have a tool bars manager, then there's nothing to do.
            '
            If Me.ToolbarsManager Is Nothing Then
                Return
            End If

            Dim popupControl As PopupControlBase = TryCast(toolbarsDockArea.Parent, PopupMenuControl)

            If Not popupControl Is Nothing Then
                ToolbarsManager.ResolvePopupAppearance(popupControl.MenuAgent.TearawayTool, appearance, requestedProps)
            ElseIf Not toolbarsDockArea Is Nothing _
                AndAlso toolbarsDockArea.DockedPosition <> DockedPosition.Floating Then
                ToolbarsManager.ResolveDockAreaAppearance(toolbarsDockArea.DockedPosition, appearance, requestedProps)
            Else
                ToolbarsManager.ResolveAppearance(appearance, requestedProps)
            End If

        End Sub

#End Region 'InitAppearance

#Region "OnAfterDraw"
        ''' <summary>
        ''' Draws the tool resize rectangle after normal drawing, so it appears over the toolbars
        ''' while a tool is being resized during customizing.
        ''' </summary>
        Protected Overloads Overrides Sub OnAfterDraw(ByRef drawParams As UIElementDrawParams)

            If Not Me.ToolbarsManager Is Nothing _
                AndAlso Me.ToolbarsManager.Customizing _
                AndAlso Not Me.ToolbarsManager.ToolBeingResized Is Nothing Then
                Me.ToolbarsManager.OnDrawToolResizeRect(Me.Control, drawParams)
            End If
        End Sub
#End Region ' OnAfterDraw

#Region "OnCaptureAborted"
        ''' <summary>
        ''' When mouse capture is lost partway through an operation, this ends any toolbar drag this
        ''' element started, clears the field and, while customizing, ends any pending tool drag or
        ''' resize. This keeps the manager from staying in a drag or resize state.
        ''' </summary>
        Protected Overloads Overrides Sub OnCaptureAborted()
            If Not Me.toolbarBeingDragged Is Nothing _
                AndAlso Not Me.ToolbarsManager Is Nothing _
                AndAlso Me.ToolbarsManager.IsToolbarBeingDragged(Me.toolbarBeingDragged) Then
                Me.ToolbarsManager.OnDragToolbarEnd()
            End If

            Me.toolbarBeingDragged = Nothing

            If Not Me.ToolbarsManager Is Nothing AndAlso Me.ToolbarsManager.Customizing Then
                If Not Me.ToolbarsManager.ToolBeingDragged Is Nothing Then
                    Me.ToolbarsManager.OnDragToolEnd()
                End If

                If Not Me.ToolbarsManager.ToolBeingResized Is Nothing Then
                    Me.ToolbarsManager.OnResizeToolEnd()
                End If
            End If

            MyBase.OnCaptureAborted()
        End Sub
#End Region 'OnCaptureAborted

#Region "OnMouseEnter"
        ''' <summary>
        ''' When the mouse comes back over a floating area that holds exactly one toolbar, this
        ''' cancels the pending close-up of the first open quick customize dropdown among that
        ''' toolbar's root toolbars, so the dropdown stays open. It does nothing while customizing
        ''' or without a manager.
        ''' </summary>
        Protected Overloads Overrides Sub OnMouseEnter()
            If Me.ToolbarsManager Is Nothing Then
                Return
            End If

            ' Here don't do anything if customizing.
            '
            If Me.ToolbarsManager.Customizing Then
                Return
            End If

            ' Handle the case where the mouse re-enters
            ' and the quick customize dropdown is in progress
            If Me.toolbarsDockArea.DockedPosition = DockedPosition.Floating _
                AndAlso Me.toolbarsDockArea.DockRows.Count = 1 _
                AndAlso CType(toolbarsDockArea.DockRows(0), DockRow).Toolbars.Count = 1 Then

                Dim tool As UltraToolbar = TryCast(CType(Me.toolbarsDockArea.DockRows(0), DockRow).Toolbars(0), UltraToolbar)

                If tool IsNot Nothing AndAlso tool.RootToolbars IsNot Nothing Then
                    For Each temp As UltraToolbar In tool.RootToolbars
                        If temp IsNot Nothing AndAlso _
                            temp.QuickCustomizeTool.IsOpen Then
                            ' Make call to toolbars manager so that all the dropdowns 
                            ' get cancelled not just the one for this tool
                            '
                            Me.ToolbarsManager.DropdownCloseupManager.CancelPendingCloseup(temp.QuickCustomizeTool.MenuAgent)

                            Exit For
                        End If
                    Next temp
                End If
            End If

            MyBase.OnMouseEnter()
        End Sub
#End Region ' OnMouseEnter

#Region "OnMouseMove"
        ''' <summary>
        ''' While this element holds mouse capture, each move continues the drag. If capture now
        ''' belongs to another element, the drag is ended. Once the manager no longer reports this
        ''' toolbar as dragged, the field is cleared so later moves do nothing.
        ''' </summary>
        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
            If Not Me.toolbarBeingDragged Is Nothing _
                AndAlso Not Me.ToolbarsManager Is Nothing _
                AndAlso Me.ToolbarsManager.IsToolbarBeingDragged(Me.toolbarBeingDragged) Then
                If ControlElement.ElementWithMouseCapture Is Me Then
                    Me.ToolbarsManager.OnDragToolbarMove()
                Else
                    Me.ToolbarsManager.OnDragToolbarEnd()
                End If
            Else
                Me.toolbarBeingDragged = Nothing
            End If
        End Sub
#End Region ' OnMouseMove

#Region "OnMouseUp"
        ''' <summary>
        ''' Ends this element's toolbar drag and clears the field before the base handles the mouse
        ''' up.
        ''' </summary>
        Protected Overloads Overrides Function OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
            If Not Me.toolbarBeingDragged Is Nothing _
                AndAlso Not Me.ToolbarsManager Is Nothing _
                AndAlso Me.ToolbarsManager.IsToolbarBeingDragged(Me.toolbarBeingDragged) Then
                Me.ToolbarsManager.OnDragToolbarEnd()
            End If

            Me.toolbarBeingDragged = Nothing

            Return MyBase.OnMouseUp(e)
        End Function
#End Region ' OnMouseUp

#Region "OnPreMouseDown"
        ''' <summary>
        ''' A right click shows the customize dialog's toolbar list while customizing (when the
        ''' dialog allows it), or the runtime toolbar list popup when the manager is enabled and not
        ''' in design mode. Client coordinates are converted to screen coordinates, and True
        ''' consumes the click. In design mode the component is selected first.
        ''' </summary>
        Protected Overloads Overrides Function OnPreMouseDown(ByRef msgInfo As MouseMessageInfo) As Boolean
            If Me.ToolbarsManager Is Nothing Then
                Return MyBase.OnPreMouseDown(msgInfo)
            End If

            If Me.ToolbarsManager.IsDesignMode Then
                Me.ToolbarsManager.EnsureComponentIsSelectedInDesigner()
            End If

            ' Toolbar visibility menu
            If (msgInfo.Buttons And MouseButtons.Right) = MouseButtons.Right Then

                If Me.ToolbarsManager.Customizing AndAlso Me.ToolbarsManager.CustomizeDialog.ShouldDisplayToolbarList Then
                    Dim sourcePoint As Point = New Point(msgInfo.X, msgInfo.Y)
                    Dim screenPoint As Point = Me.Control.PointToScreen(sourcePoint)
                    Me.ToolbarsManager.CustomizeDialog.DisplayToolbarList(screenPoint)
                    Return True
                ElseIf Not Me.ToolbarsManager.Customizing AndAlso Not Me.ToolbarsManager.IsDesignMode AndAlso Me.ToolbarsManager.Enabled Then
                    Dim clickPoint As Point = New Point(msgInfo.X, msgInfo.Y)
                    Me.ToolbarsManager.ShowToolbarListPopup(Me.Control.PointToScreen(clickPoint))
                    Return True
                End If
            End If

            Return MyBase.OnPreMouseDown(msgInfo)
        End Function
#End Region ' OnPreMouseDown

#Region "PositionChildElements"
        ''' <summary>
        ''' Stacks rows inward from the docked edge: Top grows downward from the inside top, Bottom
        ''' grows upward from the inside bottom, Left grows rightward and Right grows leftward. Each
        ''' visible toolbar becomes a child element sized from its row's slot. A floating area is
        ''' laid out separately.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()

            If Me.toolbarsDockArea.DockedPosition = DockedPosition.Floating Then
                PositionChildElementsFloating()
                Return
            End If

            Dim tempRowRect As System.Drawing.Rectangle = New Rectangle(0, 0, 0, 0)

            ' Keep the existing child elements
            ' and reset the cached childElementsCollection
            '  
            Dim existingElements As UIElementsCollection = Me.ChildElements
            ' Clearing the cache means that ChildElements.Add below builds a new collection, while
            ' the old elements stay in existingElements for reuse by ExtractExistingElement.
            Me.childElementsCollection = Nothing

            ' We are already calculating the rect inside borders so don't do it again.
            '
            Dim insideBorders As System.Drawing.Rectangle = Me.RectInsideBorders

            ' Edge of the next row across the docked direction. It starts at the inside edge that
            ' matches the docked position and moves by one row thickness plus spacing per row.
            Dim currentOffset As Integer
            Select Case toolbarsDockArea.DockedPosition
                Case DockedPosition.Right
                    currentOffset = insideBorders.Right
                Case DockedPosition.Left
                    currentOffset = insideBorders.Left
                Case DockedPosition.Bottom
                    currentOffset = insideBorders.Bottom
                Case Else
                    currentOffset = insideBorders.Top
            End Select

            For Each anyRow As Object In toolbarsDockArea.DockRows
                Dim row As DockRow = TryCast(anyRow, DockRow)

                ' Rows with no visible toolbar take no space and add no spacing.
                Dim logicalHeight As Integer = row.LogicalHeight

                If logicalHeight = 0 Then
                    Continue For
                End If

                ' Offsets along the row, measured from the inside start edge. Toolbar i's slot
                ' runs from toolbarLocations(i) to toolbarLocations(i + 1).
                Dim toolbarLocations() As Integer = row.GetToolbarLogicalPositions()

                ' initialize bumpedToolbars
                Dim bumpedToolbars As Boolean = False

                For i As Integer = 0 To row.Toolbars.Count - 1
                    Dim tool As UltraToolbar = TryCast(row.Toolbars(i), UltraToolbar)

                    If tool Is Nothing OrElse tool.VisibleResolved = False Then
                        Continue For
                    End If

                    ' if any row contains a tool that has been
                    ' bumped then we must resize all cells to fill
                    ' the entire row to prevent gap at right
                    '
                    If tool.ToolsHaveBeenBumped Then
                        ' Once any toolbar in this row has bumped tools, every later toolbar sees
                        ' the flag. The row's final entry, unless it fills the whole row, is then
                        ' stretched to the inside end so no gap is left at the far end.
                        bumpedToolbars = True
                    End If

                    ' Cache whether this tool is the last tool and bumped tools 
                    ' exist on this row 
                    '
                    Dim isLastToolbar As Boolean = bumpedToolbars AndAlso i = row.Toolbars.Count - 1 AndAlso Not tool.SettingsResolved.FillEntireRowResolved

                    ' If there is an existing element that matches the tool then
                    ' reuse it and set its rect, rather than newing a toolbar UI every time
                    '
                    Dim element As UIElement
                    ' Reuses an element of the right type from the previous layout and
                    ' reinitializes it. Task pane toolbars need a TaskPaneToolbarUIElement, and
                    ' all other toolbars use ToolbarUIElement.
                    If TypeOf tool Is UltraTaskPaneToolbar Then
                        element = CType(ExtractExistingElement(existingElements, GetType(TaskPaneToolbarUIElement), True), TaskPaneToolbarUIElement)

                        If element Is Nothing Then
                            element = New TaskPaneToolbarUIElement(Me, TryCast(tool, UltraTaskPaneToolbar), toolbarsDockArea)
                        Else
                            CType(element, TaskPaneToolbarUIElement).InitializeElement(TryCast(tool, UltraTaskPaneToolbar))
                        End If
                    Else
                        element = CType(ExtractExistingElement(existingElements, GetType(ToolbarUIElement), True), ToolbarUIElement)

                        If element Is Nothing Then
                            element = New ToolbarUIElement(Me, tool, toolbarsDockArea)
                        Else
                            CType(element, ToolbarUIElement).InitializeElement(tool)
                        End If
                    End If

                    ' Length along the row starts at the inside top for vertical areas and at the
                    ' inside left for horizontal ones.
                    Dim startOffset As Integer
                    If Me.IsVertical Then
                        startOffset = insideBorders.Y
                    Else
                        startOffset = insideBorders.X
                    End If

                    Dim logicalLength As Integer
                    ' A toolbar that fills the entire row takes the whole inside length from the
                    ' start edge and ignores its slot offsets.
                    If tool.SettingsResolved.FillEntireRowResolved Then
                        If Me.IsVertical Then
                            logicalLength = insideBorders.Height
                        Else
                            logicalLength = insideBorders.Width
                        End If
                    Else
                        startOffset += toolbarLocations(i)
                        ' Example: a slot from 0 to 120 with a toolbar width of 100 that is not
                        ' bumped gives length 100, leaving 20 unused. A width of 140 is clipped to
                        ' the slot's 120.
                        If tool.ToolsHaveBeenBumped OrElse tool.Width > toolbarLocations(i + 1) - toolbarLocations(i) Then
                            ' If the tool has been bumped, just make it as wide as possible
                            logicalLength = toolbarLocations(i + 1) - toolbarLocations(i)
                        Else
                            ' Otherwise, don't take up space for the gutter between row elements, but snap right against the border
                            ' between tools. This allows us to not allow the tool to snap to the right border unless it was bumped.
                            logicalLength = tool.Width
                        End If
                    End If

                    ' In a vertical area the row thickness is the rectangle's width and the length
                    ' along the row is its height. Horizontal areas swap these.
                    If Me.IsVertical Then
                        tempRowRect.Width = logicalHeight
                        tempRowRect.Height = logicalLength

                        If isLastToolbar Then
                            ' Example: an inside bottom of 300 and a startOffset of 180 give a
                            ' height of 119, ending one pixel short of the inside edge.
                            tempRowRect.Height = insideBorders.Bottom - startOffset - 1
                        End If

                    Else
                        tempRowRect.Width = logicalLength
                        tempRowRect.Height = logicalHeight

                        If isLastToolbar Then
                            tempRowRect.Width = insideBorders.Right - startOffset - 1
                        End If
                    End If

                    ' Insets each toolbar from the current row edge by half the padding. Example
                    ' (Bottom): currentOffset 400, Padding 2 and height 24 give Y = 400 - (1 + 24)
                    ' = 375. For Right, X = currentOffset - (logicalHeight + Padding \ 2).
                    Select Case toolbarsDockArea.DockedPosition
                        Case DockedPosition.Right
                            tempRowRect.X = currentOffset - (logicalHeight + row.Padding \ 2)
                            tempRowRect.Y = startOffset
                        Case DockedPosition.Left
                            tempRowRect.X = currentOffset + row.Padding \ 2
                            tempRowRect.Y = startOffset
                        Case DockedPosition.Bottom
                            tempRowRect.X = startOffset
                            tempRowRect.Y = currentOffset - (row.Padding \ 2 + tempRowRect.Height)
                        Case Else
                            tempRowRect.X = startOffset
                            tempRowRect.Y = currentOffset + row.Padding \ 2
                    End Select

                    element.Rect = tempRowRect
                    Me.ChildElements.Add(element)
                Next i

                ' With MSColors set, rows are separated by half the padding instead of the full
                ' padding. Example: thickness 24 and Padding 2 advance the offset by 25 instead of
                ' 26.
                Dim rowSpacing As Integer
                If Not Me.ToolbarsManager.MSColors Is Nothing Then
                    rowSpacing = row.Padding \ 2
                Else
                    rowSpacing = row.Padding
                End If

                Select Case toolbarsDockArea.DockedPosition
                    Case DockedPosition.Right
                        ' move the offset one row to the left
                        currentOffset -= logicalHeight + rowSpacing
                    Case DockedPosition.Left
                        ' move the offset one row to the right
                        currentOffset += logicalHeight + rowSpacing
                    Case DockedPosition.Bottom
                        ' move the offset one row to the top
                        currentOffset -= logicalHeight + rowSpacing
                    Case Else
                        ' move the offset one row to the bottom
                        currentOffset += logicalHeight + rowSpacing
                End Select
            Next anyRow

            ' New Toolbar Button
            '
            Dim tm As UltraToolbarsManager = Me.ToolbarsManager

            ' Places the new-toolbar button 4 pixels in from the inside left edge, with its bottom
            ' on the inside bottom, at the size the dock area reports. An existing button element
            ' is reused when one is found.
            If toolbarsDockArea.DisplayNewToolbarButton Then
                Dim button As Infragistics.Win.UltraWinToolbars.Design.NewToolbarButtonUIElement = Nothing
                button = TryCast(ExtractExistingElement(existingElements, GetType(Infragistics.Win.UltraWinToolbars.Design.NewToolbarButtonUIElement), True, Nothing), Infragistics.Win.UltraWinToolbars.Design.NewToolbarButtonUIElement)

                If button Is Nothing Then
                    button = New Infragistics.Win.UltraWinToolbars.Design.NewToolbarButtonUIElement(Me)
                End If

                button.ImageAndTextElement.Text = SR.GetString("NewToolbarButtonCaption")
                button.Style = UIElementButtonStyle.WindowsXPCommandButton
                button.ImageAndTextElement.UseTextPlacement = False

                button.ImageAndTextElement.TextHAlign = HAlign.Center
                button.ImageAndTextElement.TextVAlign = VAlign.Middle
                button.ImageAndTextElement.ImageHAlign = HAlign.Left
                button.ImageAndTextElement.ImageVAlign = VAlign.Middle

                Dim buttonSize As Size = toolbarsDockArea.NewToolbarButtonSize

                Dim buttonRect As System.Drawing.Rectangle = New Rectangle(insideBorders.X + 4, insideBorders.Bottom - buttonSize.Height, buttonSize.Width, buttonSize.Height)

                ' Adds the mouse-over state so the button always draws in its hot state, whatever
                ' the mouse position.
                button.ButtonState = button.ButtonState Or UIElementButtonState.MouseOver

                button.Rect = buttonRect
                Me.ChildElements.Add(button)
            End If

        End Sub
#End Region ' PositionChildElements

#Region "PositionChildElementsFloating"
        ''' <summary>
        ''' A floating area shows its single toolbar as one element filling the area inside its
        ''' borders. The method reads DockRows(0).Toolbars(0), so it needs at least one row holding
        ''' a toolbar.
        ''' </summary>
        Protected Sub PositionChildElementsFloating()
            ' Keep the existing child elements
            ' and reset the cached childElementsCollection
            '  
            Dim existingElements As UIElementsCollection = Me.ChildElements
            Me.childElementsCollection = Nothing


            ' In the floating state we basically create a toolbar
            ' ui element that is the same rect as the dockarea rect
            ' We do it this way to account for any border the toolbar and
            ' the dockarea may have. If we didn't the toolbar would be
            ' larger than the dockarea passed in by the form and
            ' we would overlap the popup's caption and borders.
            ' We should allways have at most one toolbar in the list
            Dim row As DockRow = TryCast(toolbarsDockArea.DockRows(0), DockRow)
            Dim toolbar As UltraToolbar = TryCast(row.Toolbars(0), UltraToolbar)
            Dim element As UIElement

            ' Support for tab sets (UltraTaskPaneToolbar)
            '
            If TypeOf toolbar Is UltraTaskPaneToolbar Then
                element = CType(ExtractExistingElement(existingElements, GetType(TaskPaneToolbarUIElement), True), TaskPaneToolbarUIElement)

                If element Is Nothing Then
                    element = New TaskPaneToolbarUIElement(Me, TryCast(toolbar, UltraTaskPaneToolbar), toolbarsDockArea)
                Else
                    CType(element, TaskPaneToolbarUIElement).InitializeElement(TryCast(toolbar, UltraTaskPaneToolbar))
                End If
            Else
                element = CType(ExtractExistingElement(existingElements, GetType(ToolbarUIElement), True), ToolbarUIElement)

                If element Is Nothing Then
                    element = New ToolbarUIElement(Me, toolbar, toolbarsDockArea)
                Else
                    CType(element, ToolbarUIElement).InitializeElement(toolbar)
                End If
            End If

            Dim elementRect As Rectangle = Me.RectInsideBorders

            ' Check for the tool having a control container as we might have
            ' a menutool with a child as a toolcontrolcontainer.
            '
            If toolbar.TearawayToolOwner Is Nothing OrElse Not toolbar.TearawayToolOwner.IsControlContainer Then
                ' Inflate(-1, -1) shrinks the rectangle by one pixel on every side, so (0, 0, 100,
                ' 50) becomes (1, 1, 98, 48). A control-container tearaway owner keeps the full
                ' size and is only shifted by (1, 1).
                elementRect.Inflate(-1, -1)
            Else
                elementRect.Offset(1, 1)
            End If

            element.Rect = elementRect

            ChildElements.Add(element)
        End Sub
#End Region ' PositionChildElementsFloating

#Region "OnDragToolbarBegin"
        ''' <summary>
        ''' Starts tracking a drag; OnMouseMove, OnMouseUp and OnCaptureAborted then drive it to its
        ''' end.
        ''' </summary>
        Friend Sub OnDragToolbarBegin(ByVal toolbar As UltraToolbar)
            Me.toolbarBeingDragged = toolbar
        End Sub
#End Region ' OnDragToolbarBegin

#Region "TransferToolbarDragCapture"
        ''' <summary>
        ''' Hands an ongoing toolbar drag to another dock area's element, and only when this element
        ''' both tracks a drag and holds mouse capture. The field is cleared before
        ''' TerminateCapture, so if ending capture reaches OnCaptureAborted, that handler does not
        ''' end the drag. The target then records the toolbar and takes capture, leaving one element
        ''' capturing.
        ''' </summary>
        Friend Sub TransferToolbarDragCapture(ByVal dockAreaToReceiveCapture As UltraToolbarsDockAreaUIElement)
            Dim toolbar As UltraToolbar

            If Me.toolbarBeingDragged Is Nothing OrElse Me IsNot ControlUIElementBase.ControlElementWithMouseCapture Then
                Return
            End If

            If dockAreaToReceiveCapture Is Nothing Then
                Return
            End If

            toolbar = Me.toolbarBeingDragged
            Me.toolbarBeingDragged = Nothing
            Me.TerminateCapture()

            dockAreaToReceiveCapture.OnDragToolbarBegin(toolbar)
            dockAreaToReceiveCapture.CaptureMouseForElement(dockAreaToReceiveCapture)
        End Sub
#End Region ' TransferToolbarDragCapture

#Region "IsVertical"
        ''' <summary>
        ''' True for areas docked left or right. Top, Bottom and Floating lay their rows out
        ''' horizontally.
        ''' </summary>
        Public ReadOnly Property IsVertical() As Boolean
            Get
                Return _
                    Me.toolbarsDockArea.DockedPosition = DockedPosition.Left OrElse _
                    Me.toolbarsDockArea.DockedPosition = DockedPosition.Right

            End Get
        End Property
#End Region ' IsVertical

#Region "ToolbarsManager"
        Public ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
                Return Me.toolbarsDockArea.ToolbarsManager
            End Get
        End Property
#End Region ' ToolbarsManager

#Region "IsPopupArea"
        Friend ReadOnly Property IsPopupArea() As Boolean
            Get
                Return Me.popupArea
            End Get
        End Property
#End Region ' IsPopupArea

    End Class

End Namespace

#End Region ' UltraToolbarsDockAreaUIElement
