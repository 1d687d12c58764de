Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinToolbars.Design


Namespace Infragistics.Win.UltraWinToolbars

	Partial Public Class UltraToolbarsManager
		Inherits UltraComponentControlManagerBase

#Region "Member Variables"


#End Region

#Region "Methods"

#Region "OnResizeToolBegin"

		''' <summary>
		''' Nothing happens without a resize edge or a customize dialog. Otherwise capture is taken
		''' here and released only in OnResizeToolEnd.
		''' </summary>
		Friend Sub OnResizeToolBegin(ByVal tool As ToolBase, ByVal toolResizeInitialEdge As ToolResizeEdges)
			If toolResizeInitialEdge = ToolResizeEdges.None Then
				Return
			End If

			If _customizeDialog Is Nothing Then
				Return
			End If

			Me.SetCustomizeDialogCapture(True)

			_toolBeingResized = tool
			' The starting rectangle is kept in screen coordinates so it can be compared directly
			' with Control.MousePosition.
			toolResizeInitialRect = tool.UIElement.Control.RectangleToScreen(tool.UIElement.Rect)
			toolResizeLastRect = toolResizeInitialRect
			Me.toolResizeInitialEdge = toolResizeInitialEdge

			_toolBeingResized.UIElement.Invalidate(True)

			Dim frameRect As Rectangle = Rectangle.Empty

			If Me.toolResizeInitialEdge = ToolResizeEdges.Left OrElse Me.toolResizeInitialEdge = ToolResizeEdges.Top Then
				frameRect = New Rectangle(toolResizeInitialRect.X + 1, toolResizeInitialRect.Y + 1, toolResizeInitialRect.Width - 1, toolResizeInitialRect.Height - 1)
			ElseIf Me.toolResizeInitialEdge = ToolResizeEdges.Right Then
				frameRect = New Rectangle(toolResizeInitialRect.X, toolResizeInitialRect.Y + 1, toolResizeInitialRect.Width, toolResizeInitialRect.Height - 1)
			Else
				frameRect = New Rectangle(toolResizeInitialRect.X + 1, toolResizeInitialRect.Y, toolResizeInitialRect.Width - 1, toolResizeInitialRect.Height)
			End If

			' ControlPaint.DrawReversibleFrame inverts screen pixels, so drawing the same
			' rectangle a second time restores them. Each frame drawn during a resize must be
			' erased later with exactly the same rectangle, or a stray outline stays on screen.
			ControlPaint.DrawReversibleFrame(frameRect, SystemColors.Control, FrameStyle.Thick)
		End Sub

#End Region

#Region "OnResizeToolMove"

		Friend Sub OnResizeToolMove()
			If _toolBeingResized Is Nothing Then
				Return
			End If

			Dim mousePos As Point = Control.MousePosition
			Dim oldRect As Rectangle = toolResizeLastRect
			Dim newRect As Rectangle = toolResizeLastRect
			Dim newExtent As Integer = 0

			If toolResizeInitialEdge = ToolResizeEdges.Left Then
				' Extents are measured in screen coordinates from the edge opposite the one
				' dragged. For example, with the last rectangle at X=100 and width 80 (Right=180)
				' and the mouse at X=120, the new extent is 60.
				newExtent = toolResizeLastRect.Right - mousePos.X
			End If

			If toolResizeInitialEdge = ToolResizeEdges.Right Then
				newExtent = mousePos.X - toolResizeLastRect.Left
			End If

			If toolResizeInitialEdge = ToolResizeEdges.Top Then
				newExtent = toolResizeLastRect.Bottom - mousePos.Y
			End If

			If toolResizeInitialEdge = ToolResizeEdges.Bottom Then
				newExtent = mousePos.Y - toolResizeLastRect.Top
			End If

			' A tool in a menu cannot have its left edge dragged to the right of where it started.
			' In that case the rectangle snaps back to the starting one instead of shrinking.
			If _toolBeingResized.OwnerIsMenuInternal AndAlso toolResizeInitialEdge = ToolResizeEdges.Left AndAlso mousePos.X > toolResizeInitialRect.X Then
				newRect = toolResizeInitialRect
			ElseIf newExtent < _toolBeingResized.MinWidthResolved Then
				If toolResizeInitialEdge = ToolResizeEdges.Left Then
					newRect.X = newRect.Right - _toolBeingResized.MinWidthResolved
					newRect.Width = _toolBeingResized.MinWidthResolved
				ElseIf toolResizeInitialEdge = ToolResizeEdges.Right Then
					newRect.Width = _toolBeingResized.MinWidthResolved
				ElseIf toolResizeInitialEdge = ToolResizeEdges.Top Then
					newRect.Y = newRect.Bottom - _toolBeingResized.MinWidthResolved
					newRect.Height = _toolBeingResized.MinWidthResolved
				Else
					newRect.Height = _toolBeingResized.MinWidthResolved
				End If
			ElseIf _toolBeingResized.OwnerIsToolbarInternal Then
				' Keep the tool within the display area of its toolbar control
				Dim displayRect As Rectangle = _toolBeingResized.UIElement.Control.RectangleToScreen(_toolBeingResized.UIElement.Control.DisplayRectangle)

				' On a toolbar, a drag past the display rectangle pins the dragged edge to that
				' rectangle. Only inside it does the raw mouse extent apply.
				If toolResizeInitialEdge = ToolResizeEdges.Left AndAlso mousePos.X < displayRect.Left Then
					newRect.X = displayRect.Left
					newRect.Width = toolResizeInitialRect.Right - displayRect.Left
				ElseIf toolResizeInitialEdge = ToolResizeEdges.Right AndAlso mousePos.X > displayRect.Right Then
					newRect.Width = displayRect.Right - newRect.Left
				ElseIf toolResizeInitialEdge = ToolResizeEdges.Top AndAlso mousePos.Y < displayRect.Top Then
					newRect.Y = displayRect.Top
					newRect.Height = toolResizeInitialRect.Bottom - displayRect.Top
				ElseIf toolResizeInitialEdge = ToolResizeEdges.Bottom AndAlso mousePos.Y > displayRect.Bottom Then
					newRect.Height = displayRect.Bottom - newRect.Top
				ElseIf toolResizeInitialEdge = ToolResizeEdges.Left Then
					' For the left edge, the right side stays fixed. Using the example above gives
					' X = 180 - 60 = 120 and width 60.
					newRect.X = newRect.Right - newExtent
					newRect.Width = newExtent
				ElseIf toolResizeInitialEdge = ToolResizeEdges.Right Then
					newRect.Width = newExtent
				ElseIf toolResizeInitialEdge = ToolResizeEdges.Top Then
					newRect.Y = newRect.Bottom - newExtent
					newRect.Height = newExtent
				Else
					newRect.Height = newExtent
				End If
			ElseIf toolResizeInitialEdge = ToolResizeEdges.Left Then
				newRect.X = newRect.Right - newExtent
				newRect.Width = newExtent
			ElseIf toolResizeInitialEdge = ToolResizeEdges.Right Then
				newRect.Width = newExtent
			ElseIf toolResizeInitialEdge = ToolResizeEdges.Top Then
				newRect.Y = newRect.Bottom - newExtent
				newRect.Height = newExtent
			Else
				newRect.Height = newExtent
			End If

			' The frame is redrawn only when the rectangle changes. Each erase and draw must stay
			' paired, because an unmatched XOR draw leaves an outline behind.
			If Not newRect.Equals(oldRect) Then
				' erase the previous frame
				Dim oldFrame As Rectangle = Rectangle.Empty

				If toolResizeInitialEdge = ToolResizeEdges.Left Then
					oldFrame = New Rectangle(oldRect.X + 1, oldRect.Y + 1, oldRect.Width - 1, oldRect.Height - 1)
				ElseIf toolResizeInitialEdge = ToolResizeEdges.Right Then
					oldFrame = New Rectangle(oldRect.X, oldRect.Y + 1, oldRect.Width, oldRect.Height - 1)
				ElseIf toolResizeInitialEdge = ToolResizeEdges.Top Then
					oldFrame = New Rectangle(oldRect.X + 1, oldRect.Y + 1, oldRect.Width - 1, oldRect.Height - 1)
				Else
					oldFrame = New Rectangle(oldRect.X + 1, oldRect.Y, oldRect.Width - 1, oldRect.Height)
				End If

				ControlPaint.DrawReversibleFrame(oldFrame, SystemColors.Control, FrameStyle.Thick)

				' draw the new frame
				Dim newFrame As Rectangle = Rectangle.Empty

				If toolResizeInitialEdge = ToolResizeEdges.Left Then
					newFrame = New Rectangle(newRect.X + 1, newRect.Y + 1, newRect.Width - 1, newRect.Height - 1)
				ElseIf toolResizeInitialEdge = ToolResizeEdges.Right Then
					newFrame = New Rectangle(newRect.X, newRect.Y + 1, newRect.Width, newRect.Height - 1)
				ElseIf toolResizeInitialEdge = ToolResizeEdges.Top Then
					newFrame = New Rectangle(newRect.X + 1, newRect.Y + 1, newRect.Width - 1, newRect.Height - 1)
				Else
					newFrame = New Rectangle(newRect.X + 1, newRect.Y, newRect.Width - 1, newRect.Height)
				End If

				ControlPaint.DrawReversibleFrame(newFrame, SystemColors.Control, FrameStyle.Thick)

				' This becomes the rectangle the next move erases and the one OnResizeToolEnd
				' erases, so it must always match the frame currently shown.
				toolResizeLastRect = newRect
			End If
		End Sub

#End Region

#Region "OnResizeToolEnd"

		''' <summary>
		''' Call only after a successful OnResizeToolBegin: _toolBeingResized and the saved
		''' rectangles are used without checks.
		''' </summary>
		Friend Sub OnResizeToolEnd()
			Cursor.Current = Cursors.Default

			' erase the last frame
			Dim frameRect As Rectangle = Rectangle.Empty

			If toolResizeInitialEdge = ToolResizeEdges.Left Then
				frameRect = New Rectangle(toolResizeLastRect.X + 1, toolResizeLastRect.Y + 1, toolResizeLastRect.Width - 1, toolResizeLastRect.Height - 1)
			ElseIf toolResizeInitialEdge = ToolResizeEdges.Right Then
				frameRect = New Rectangle(toolResizeLastRect.X, toolResizeLastRect.Y + 1, toolResizeLastRect.Width, toolResizeLastRect.Height - 1)
			ElseIf toolResizeInitialEdge = ToolResizeEdges.Top Then
				frameRect = New Rectangle(toolResizeLastRect.X + 1, toolResizeLastRect.Y + 1, toolResizeLastRect.Width - 1, toolResizeLastRect.Height - 1)
			Else
				frameRect = New Rectangle(toolResizeLastRect.X + 1, toolResizeLastRect.Y, toolResizeLastRect.Width - 1, toolResizeLastRect.Height)
			End If

			' The last outline is erased before the new width is applied. Once DirtyChildElements
			' runs, the tool repaints at its new size.
			ControlPaint.DrawReversibleFrame(frameRect, SystemColors.Control, FrameStyle.Thick)

			If toolResizeInitialEdge = ToolResizeEdges.Left OrElse toolResizeInitialEdge = ToolResizeEdges.Right Then
				Dim widthDelta As Integer = 0

				If _toolBeingResized.OwnerIsToolbarInternal Then
					' The new width is the old resolved width plus the change in outline width.
					' For example, an 80 wide outline dragged to 110 adds 30.
					widthDelta = toolResizeLastRect.Width - toolResizeInitialRect.Width
				Else
					Dim item As MenuItemBase = TryCast(_toolBeingResized.UIElement.GetContext(GetType(MenuItemBase), True), MenuItemBase)

					If item IsNot Nothing Then
						' For menu items the menu agent adds its own width adjustment on top of
						' the outline change.
						widthDelta = toolResizeLastRect.Width - toolResizeInitialRect.Width + item.MenuAgent.GetMenuItemWidthDelta(item)
					Else
						widthDelta = toolResizeLastRect.Width - toolResizeInitialRect.Width
					End If
				End If

				_toolBeingResized.UnderlyingTool.InstanceProps.Width = _toolBeingResized.WidthResolved + widthDelta
			Else
				' Top or bottom drags change the Width property by the difference in outline
				' height.
				_toolBeingResized.UnderlyingTool.InstanceProps.Width = _toolBeingResized.WidthResolved + (toolResizeLastRect.Height - toolResizeInitialRect.Height)
			End If

			If _toolBeingResized.OwnerIsMenuInternal Then
				_toolBeingResized.OwningMenuInternal.MenuAgent.RecalculateDropdownSize()
			End If

			' Clearing the tool makes any later OnResizeToolMove return at once. Capture is
			' released only after the new size has been stored.
			_toolBeingResized = Nothing
			toolResizeLastRect = Rectangle.Empty

			Me.SetCustomizeDialogCapture(False)

			Me.DirtyChildElements()
		End Sub

#End Region

#Region "OnTaskPaneContentControlLeave"

		Friend Sub OnTaskPaneContentControlLeave(ByVal toolbar As UltraTaskPaneToolbar)
			If toolbar Is Nothing Then
				Return
			End If

			' Only a leave from the pane recorded as last active clears it, so a late leave from
			' an earlier pane cannot clear a newer one.
			If toolbar Is Me.LastActiveTaskPane Then
				Me.LastActiveTaskPane = Nothing
				Me.VerifyActiveTaskPaneToolbar()
			End If
		End Sub

#End Region

#Region "OnTaskPaneContentControlEnter"

		Friend Sub OnTaskPaneContentControlEnter(ByVal toolbar As UltraTaskPaneToolbar)
			Me.LastActiveTaskPane = toolbar
		End Sub

#End Region

#Region "PerformExitEditModeTasks"

		Friend Sub PerformExitEditModeTasks()
			If Me.ToolBeingEdited IsNot Nothing Then
				' store the most recently used fonts of a font list tool
				Dim fontTool As FontListTool = TryCast(Me.ToolBeingEdited.UnderlyingTool, FontListTool)
				Dim fontEditor As FontNameEditor = TryCast(Me.ToolBeingEdited.Editor, FontNameEditor)

				' The MRU list is copied only when both the tool and its editor are font types.
				If fontTool IsNot Nothing AndAlso fontEditor IsNot Nothing Then
					fontTool.MruItems.All = fontEditor.MRUList
				End If
			End If
		End Sub

#End Region

#Region "PointInToolResizeArea"

		''' <summary>
		''' True when the point lies in a 5 pixel band inside any edge named by the flags. For
		''' example, the Right band of (0,0,100,20) covers X 95 to 99. Contains excludes the far
		''' edge.
		''' </summary>
		Friend Shared Function PointInToolResizeArea(ByVal resizeArea As ToolResizeEdges, ByVal toolRect As Rectangle, ByVal point As Point) As Boolean
			If resizeArea = ToolResizeEdges.None Then
				Return False
			End If

			Dim edgeRect As Rectangle = Rectangle.Empty
			Dim edgeSize As Integer = 5
			Dim edges As New ArrayList(4)

			If (resizeArea And ToolResizeEdges.Top) = ToolResizeEdges.Top Then
				' These numbers are only local labels for the Select Case below.
				edges.Add(1)
			End If

			If (resizeArea And ToolResizeEdges.Bottom) = ToolResizeEdges.Bottom Then
				edges.Add(2)
			End If

			If (resizeArea And ToolResizeEdges.Left) = ToolResizeEdges.Left Then
				edges.Add(4)
			End If

			If (resizeArea And ToolResizeEdges.Right) = ToolResizeEdges.Right Then
				edges.Add(8)
			End If

			For Each edge As Integer In edges
				edgeRect = toolRect

				Select Case edge
					Case 1
						edgeRect.Height = edgeSize
					Case 2
						edgeRect.Y = edgeRect.Bottom - edgeSize
						edgeRect.Height = edgeSize
					Case 4
						edgeRect.Width = edgeSize
					Case 8
						edgeRect.X = edgeRect.Right - edgeSize
						edgeRect.Width = edgeSize
				End Select

				If edgeRect.Contains(point) Then
					Return True
				End If
			Next

			Return False
		End Function

#End Region

#Region "ProcessCtrlTabNavigation"

		''' <summary>
		''' Processes ctrl-tab navigation
		''' </summary>
		''' <returns>Returns true if the navigation resulted in a new tool being activated</returns>
		Friend Function ProcessCtrlTabNavigation() As Boolean
			' If we are editing a tool (e.g. the combo is
			' showing its dropdown via a click on the
			' dropdown button) then we want to let the
			' tool handle the ctrl+tab.
			If Me.ToolBeingEdited IsNot Nothing Then
				Return False
			End If

			' Do not process ctrl+tab if we are resizing.
			If Nothing IsNot Me.ToolBeingResized Then
				Return False
			End If

			' If we are customizing do not process the ctrl+tab.
			If Me.Customizing Then
				Return False
			End If

            ' Trap ctrl-tab if a toolbar is dragged
            If Me.ToolbarBeingDragged IsNot Nothing Then
                Return False
            End If

            ' Trap ctrl-tab if a tool is dragged
            If Me.ToolBeingDragged IsNot Nothing Then
                Return False
            End If

            ' We should not allow ctrl-tab if we are removing a tearaway toolbar.
            '
            If Me.tearawayBeingDragged IsNot Nothing Then
                Return False
            End If

			Dim focusedTool As ToolBase = Me.ToolWithFocus

			' If we haven't interacted with a task pane and no tool currently
			' has focus then dont allow the ctrl+tab.
			'
			If focusedTool Is Nothing AndAlso ( Nothing Is Me.LastActiveTaskPane OrElse Not Me.IsTaskPaneToolbarActive(Me.LastActiveTaskPane)) Then
				Return False
			End If

			' Ctrl must still be held when this runs. Otherwise the tab is left to normal
			' handling.
			If (Control.ModifierKeys And Keys.Control) <> Keys.Control Then
				Return False
			End If

			Dim currentToolbar As UltraToolbar
			' Holding Shift reverses the direction of navigation.
			Dim fFwd As Boolean = (Control.ModifierKeys And Keys.Shift) = 0

			' if we have an tool that has focus then get that 
			' tool's toolbar
			'
			If Not focusedTool Is Nothing Then
				currentToolbar = Me.GetRootToolbar(focusedTool)

			Else
				' must be a task pane
				'
				currentToolbar = Me.LastActiveTaskPane
			End If

			' A tool with no root toolbar leaves nothing to navigate from.
			If currentToolbar Is Nothing Then Return False

			' get the next visible toolbar
			'
			Dim tb As UltraToolbar = Me.GetNextToolbar(currentToolbar, fFwd, True)

			Dim lastUnderlyingToolbarTried As UltraToolbar = Nothing

			' The loop stops on a return to the starting toolbar or a Nothing result. It also
			' stops if GetNextToolbar returns the same toolbar twice in a row, which would
			' otherwise loop forever.
			While tb IsNot currentToolbar AndAlso Not tb Is Nothing AndAlso tb IsNot lastUnderlyingToolbarTried
				' get the first tool in the toolbar
				'
				Dim tool As ToolBase = tb.Tools.GetNextTool(Nothing, True, True, True, False)

                If Not tool Is Nothing Then
                    ' Close any open toolbar dropdowns
                    Me.CloseAllOpenToolbarSubmenus()

                    ' activate the tool
                    '
                    If TypeOf tb Is UltraTaskPaneToolbar Then
                        ' A task pane activates itself, so toolbar capture and the active tool are
                        ' cleared rather than pointing at its first tool.
                        Me.ToolbarWithCapture = Nothing
                        Me.ActiveTool = Nothing

                        CType(tb, UltraTaskPaneToolbar).Activate(False)
                    Else
                        Me.ToolbarWithCapture = tb
                        Me.ActiveTool = tool
                    End If

                    ' Return true if we were successful at navigating.
                    Return True

                End If

                ' Store the last toolbar we tried so that we can break if we've cycled through all
                ' valid toolbars, i.e. the getnexttoolbar returned the original one.
                '
                lastUnderlyingToolbarTried = tb

                ' get the next visible toolbar
                '
                tb = Me.GetNextToolbar(tb, fFwd, True)
            End While

			' Return false if we were unsuccessful at navigating.
			Return False
		End Function

#End Region

#Region "ProcessMenuMouseDownWhileCustomizing"

        Friend Sub ProcessMenuMouseDownWhileCustomizing(ByVal controlElement As ControlUIElementBase, ByVal e As System.Windows.Forms.MouseEventArgs)
            If controlElement Is Nothing OrElse Me.Customizing = False Then
                Return
            End If

            Dim ctrl As Control = controlElement.Control

            If ctrl Is Nothing OrElse ctrl.IsDisposed OrElse ctrl.Disposing Then
                Return
            End If

            Dim menuPoint As Point = New Point(e.X, e.Y)

            Dim element As UIElement = controlElement.ElementFromPoint(menuPoint)

            If element Is Nothing Then
                Return
            End If

            Dim item As MenuItemBase = Nothing

            ' Walk up the element chain until we reach the control element
            ' to find the menu item under the mouse.
            While element IsNot controlElement
                item = TryCast(element.GetContext(GetType(MenuItemBase), False), MenuItemBase)

                If item IsNot Nothing Then
                    Exit While
                End If

                element = element.Parent
            End While

            If item Is Nothing OrElse item.Tool Is Nothing OrElse item.ParentCollection Is Nothing Then
                Return
            End If

            ' Special tools are never selected or dragged. Only the new tool placeholder reacts,
            ' by offering its menu.
            If item.Tool.IsSpecialTool Then
                If TypeOf item.Tool Is NewToolPlaceHolderTool AndAlso Me.Customizing Then
                    Dim location As Point = ctrl.PointToScreen(New Point(e.X, e.Y))

                    Me.CustomizeDialog.DisplayNewToolContextMenu(TryCast(item.Tool, NewToolPlaceHolderTool), location)
                End If
                Return
            End If

            'unset the IsBeingCustomized property for the previously
            'selected tool 
            If Not Me.menuItemBeingCustomized Is Nothing AndAlso Not Me.menuItemBeingCustomized.Disposed AndAlso Not Me.menuItemBeingCustomized.ParentCollection Is Nothing Then
				Me.menuItemBeingCustomized.IsBeingCustomized = False
			End If

			'set the IsBeingCustomized property for
			'the tool that was clicked and set the 
			'menuItemBeingCustomized reference to this item

            item.IsBeingCustomized = True
            Me.menuItemBeingCustomized = item

            'close the open submenu tools, leaving the clicked popup menu
            'tool open when it was clicked with the left button
            If item.Tool IsNot Nothing AndAlso TypeOf item.Tool.UnderlyingTool Is PopupMenuTool AndAlso e.Button = MouseButtons.Left Then
                item.MenuAgent.CloseOpenSubmenuTools(item, False)
            Else
                item.MenuAgent.CloseOpenSubmenuTools(Nothing, False)
            End If

            element.Parent.Invalidate()

            If e.Button = MouseButtons.Right Then
                Dim location As Point = ctrl.PointToScreen(New Point(e.X, e.Y))
                item.DisplayCustomizeContextMenu(location)
            End If

            ' We need to do mouse down handling for popup menu items
            If item.Tool IsNot Nothing AndAlso TypeOf item.Tool.UnderlyingTool Is PopupMenuTool AndAlso e.Button = MouseButtons.Left Then
                'Toggle the open state if the item is clicked again
                If item.IsOpen Then
                    item.CloseDropDown(False)
                Else
                    Const setFocusToPopup As Boolean = False

                    Dim rootItemRect As Rectangle

                    If IsXpOr2003OrVS2005Style Then
                        Dim parentPopupMenuControl As PopupMenuControlUIElement = TryCast(element.GetAncestor(GetType(PopupMenuControlUIElement)), PopupMenuControlUIElement)
                        If parentPopupMenuControl IsNot Nothing Then
                            rootItemRect = parentPopupMenuControl.Rect
                            ' In these styles the submenu opens beside the whole parent popup,
                            ' shrunk by one pixel on each side, rather than beside the single
                            ' item.
                            rootItemRect.Inflate(-1, -1)
                        Else
                            rootItemRect = element.Rect
                        End If
                    Else
                        rootItemRect = element.Rect
                    End If

                    Dim locationOnScreen As New Point(rootItemRect.Right, element.Rect.Top)

                    item.DropDown(CType(item.MenuAgent.PopupControl, Control), ctrl.PointToScreen(locationOnScreen), ctrl.RectangleToScreen(rootItemRect), DropDownPosition.RightOfExclusionRect, setFocusToPopup, False, False, Not Me.Customizing)
                End If
            Else
                If Me.IsDesignMode Then
                    If TypeOf item Is TaskPaneToolMenuItem AndAlso item.Tool IsNot Nothing Then
                        ' In design mode, clicking a task pane item's image raises the tool click.
                        If item.GetImageRect(element).Contains(menuPoint) = True Then
                            item.OnClick() ' this fires the ToolClick event
                        End If
                    End If
                End If
            End If

            If e.Button = MouseButtons.Left Then

                ' If this item has an adjustable area then 
                ' the user wants to resize this tool.
                '
                If element.PointInAdjustableArea(menuPoint) Then
                    Me.OnResizeToolBegin(item.Tool, Me.ElementEdgeContainingPoint(element, menuPoint))
                    Return
                End If

                Me.OnDragToolBegin(item.Tool)
            End If
        End Sub

#End Region

#Region "ProcessToolbarMouseDownWhileCustomizing"

        Friend Function ProcessToolbarMouseDownWhileCustomizing(ByVal controlElement As ControlUIElementBase, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean

            If controlElement Is Nothing OrElse Me.Customizing = False Then
                Return False
            End If

            Dim ctrl As Control = controlElement.Control

            If ctrl Is Nothing OrElse ctrl.IsDisposed OrElse ctrl.Disposing Then
                Return False
            End If

            Dim toolbarPoint As Point = New Point(e.X, e.Y)

            Dim element As UIElement = controlElement.ElementFromPoint(toolbarPoint)

            If element Is Nothing Then
                Return False
            End If

            ' retrieve the toolbar and/or tool
            ' that currently has captured the mouse
            Dim toolbar As UltraToolbar = Nothing
            If TypeOf ctrl Is FloatingToolbarWindow Then
                ' On a floating window only a left click on the caption starts a toolbar drag.
                ' Anything else is left unhandled.
                If e.Button <> MouseButtons.Left Then
                    Return False
                End If

                If TypeOf element Is FloatingToolbarCaptionAreaUIElement OrElse Not element.GetAncestor(GetType(FloatingToolbarCaptionAreaUIElement)) Is Nothing Then
                    Me.PopupManager.CloseAllPopups()
                End If

                ' Clicking on the text area of the caption should act the same way as clicking on the caption itself.
                If TypeOf element Is TextUIElement Then
                    element = element.Parent
                End If

                If Not TypeOf element Is FloatingToolbarCaptionAreaUIElement Then
                    Return False
                End If

                toolbar = CType(ctrl, FloatingToolbarWindow).Toolbar
            End If

            If e.Button = MouseButtons.Left Then
                If TypeOf element Is GrabHandleUIElement Then
                    toolbar = CType(element, GrabHandleUIElement).Toolbar
                ElseIf TypeOf element Is ToolbarUIElement Then
                    toolbar = CType(element, ToolbarUIElement).Toolbar
                ElseIf TypeOf element Is TaskPaneToolbarUIElement Then
                    toolbar = CType(element, TaskPaneToolbarUIElement).Toolbar
                ElseIf (TypeOf element Is ToolSeparatorUIElement OrElse TypeOf element Is Infragistics.Win.Pager.PagerContentAreaUIElement OrElse TypeOf element Is NavigationButtonAreaUIElement OrElse _
                        TypeOf element Is NavigationToolSeparatorUIElement) Then
                    toolbar = TryCast(element.GetContext(GetType(UltraToolbar)), UltraToolbar)
                End If
            End If

            ' Once a toolbar has been identified, the click drags the whole toolbar rather than
            ' any tool in it.
            If Not toolbar Is Nothing Then
                ' Use the owning toolbar of a task pane toolbar's
                ' underlying toolbar.
                If Not toolbar.OwningTaskPaneToolbar Is Nothing Then
                    toolbar = toolbar.OwningTaskPaneToolbar
                End If

                ' An inherited toolbar cannot be dragged while in the designer. False leaves the
                ' click unhandled.
                If toolbar.Inherited AndAlso MyBase.DesignMode Then
                    Return False
                End If

                ' Calculate the drag offset and tell the mgr that we are dragging a toolbar
                '
                Dim pt As Point = ToolbarUIElement.GetToolbarDragOffset(toolbar, toolbar.UIElement, toolbarPoint)
                Me.OnDragToolbarBegin(toolbar, pt)
                Return True
            End If

            Dim tool As ToolBase = Nothing

            While Not element Is controlElement
                tool = TryCast(element.GetContext(GetType(ToolBase), False), ToolBase)

                ' if we found a tool return it.
                '
                If Not tool Is Nothing Then Exit While

                ' Navigate up through the hierarchy so that we can find
                ' an element which has the tool's context.
                element = element.Parent
            End While

            If tool Is Nothing Then
                Return False
            End If

            ' If it is a new tool placeholder then give the user the opportunity
            ' to specify which toolbar to add a new tool to.
            If (tool.IsSpecialTool AndAlso Not TypeOf tool Is TaskPaneToolbarMenuTool) Then
                ' Make sure to close any submenus before attempting to show the customize
                ' menu for a task pane toolbar.
                If TypeOf tool Is TaskPaneToolbarLabelTool AndAlso CType(tool, TaskPaneToolbarLabelTool).OwningTaskPaneToolbar.ShowInsertNewToolMessage Then
                    Me.CloseAllOpenToolbarSubmenus()

                    ' The label of a task pane showing its insert message is replaced by that
                    ' toolbar's placeholder, so the new tool menu can open for it.
                    tool = CType(tool, TaskPaneToolbarLabelTool).OwningTaskPaneToolbar.Tools.NewToolPlaceHolder
                End If

                ' For task pane toolbars we capture to the dialog
                ' so that we get a mouse up processing to clear any hover highlight.
                If e.Button = MouseButtons.Left AndAlso Me.CustomizeDialog IsNot Nothing AndAlso _
                    tool IsNot Nothing AndAlso (tool.OwnerIsToolbarInternal AndAlso tool.OwningToolbarInternal.OwningTaskPaneToolbar IsNot Nothing _
                    OrElse tool.OwnerIsMenuInternal AndAlso TypeOf tool.OwningMenuInternal Is TaskPaneToolbarMenuTool) Then

                    ' Reached for a left click, with a dialog present, on a task pane toolbar tool
                    ' or on a tool whose owning menu is a TaskPaneToolbarMenuTool.
                    Me.CustomizeDialog.SetCapture(True)
                End If

                If TypeOf tool Is NewToolPlaceHolderTool Then
                    Dim location As Point = element.Control.PointToScreen(New Point(e.X, e.Y))

                    Me.CustomizeDialog.DisplayNewToolContextMenu(TryCast(tool, NewToolPlaceHolderTool), location)
                    Return True
                End If

                Return False
            End If

            If tool.OwnerIsToolbarInternal Then
                ' Returning True consumes the click on a toolbar that forbids customizing, so
                ' nothing gets selected or dragged.
                If Not tool.OwningToolbarInternal.SettingsResolved.AllowCustomizeResolved Then
                    Return True
                End If
            End If

            'Set the tool being customized
            '
            If tool IsNot Nothing AndAlso tool.IsSpecialTool Then
                Me.ToolBeingCustomized = Nothing
            Else
                Me.ToolBeingCustomized = tool
            End If

            If TypeOf tool Is PopupMenuTool Then

                If e.Button = MouseButtons.Right Then

                    'Display the context menu
                    '
                    If Not tool.IsSpecialTool Then
                        ' Close the submenus for menu and task pane header toolbars
                        If DirectCast(tool, PopupMenuTool).OwningToolbarInternal.ToolbarType = ToolbarType.PopupMenu _
                           OrElse DirectCast(tool, PopupMenuTool).OwningToolbarInternal.ToolbarType = ToolbarType.TaskPaneHeader Then
                            Me.CloseAllOpenToolbarSubmenus()
                        End If

                        Dim location As Point = ctrl.PointToScreen(New Point(e.X, e.Y))

                        If Not Me.CustomizeDialog Is Nothing Then
                            Me.CustomizeDialog.DisplayToolContextMenu(tool, location)
                        End If

                    End If

                End If

                ' handle the left click to display the popup
                '
                If e.Button = MouseButtons.Left Then

                    'Toggle the open state if the item is clicked again
                    Dim popupTool As PopupMenuTool = TryCast(tool, PopupMenuTool)

                    If popupTool.IsOpen Then
                        popupTool.CloseDropDown(False)
                    Else
                        If popupTool.OwningToolbarInternal IsNot Nothing AndAlso (popupTool.OwningToolbarInternal.ToolbarType = ToolbarType.PopupMenu _
                         OrElse popupTool.OwningToolbarInternal.ToolbarType = ToolbarType.TaskPaneHeader) Then
                            Me.CloseAllOpenToolbarSubmenus()
                        End If

                        Dim parent As Control = Nothing
                        ' Dropdowns from popup menu toolbars are parented to DockWithinContainer.
                        ' All others are parented to the clicked control.
                        If popupTool.OwningToolbarInternal.ToolbarType = ToolbarType.PopupMenu Then
                            parent = Me.DockWithinContainer
                        Else
                            parent = ctrl
                        End If

                        Dim rootItemRect As Rectangle = ctrl.RectangleToScreen(element.Rect)

                        ' In XP popuptools in taskpane toolbars are drawn with a margin.
                        '
                        Dim drawnWithoutMargin As Boolean = Me.Style = ToolbarStyle.Office2000

                        ' If this was not a menu, then put it below the tool otherwise
                        ' we should compensate for the border by just adjusting the y pos
                        '
                        Dim locationOnCtrl As Point

                        If popupTool.OwningToolbarInternal IsNot Nothing AndAlso popupTool.OwningToolbarInternal.OwningTaskPaneToolbar IsNot Nothing Then
                            If drawnWithoutMargin Then
                                ' Inside a task pane the dropdown is right aligned with the tool.
                                ' For example, Right=200 and a required width of 150 put it at
                                ' X=50.
                                locationOnCtrl = ctrl.PointToScreen(New Point(element.Rect.Right - popupTool.MenuAgent.CalculateRequiredDropDownSize().Width, element.Rect.Bottom))
                            Else
                                locationOnCtrl = ctrl.PointToScreen(New Point(element.Rect.Right - popupTool.MenuAgent.CalculateRequiredDropDownSize().Width, element.Rect.Bottom - 1))
                            End If
                        Else
                            If popupTool.IsVertical Then
                                locationOnCtrl = ctrl.PointToScreen(New Point(element.Rect.X, element.Rect.Top))
                            Else
                                If drawnWithoutMargin Then
                                    locationOnCtrl = ctrl.PointToScreen(New Point(element.Rect.X, element.Rect.Bottom))
                                Else

                                    ' Styles with a margin start the dropdown one pixel higher,
                                    ' overlapping the tool's bottom edge.
                                    locationOnCtrl = ctrl.PointToScreen(New Point(element.Rect.X, element.Rect.Bottom - 1))
                                End If
                            End If
                        End If

                        Dim dropPosition As DropDownPosition

                        If popupTool.IsVertical Then
                            dropPosition = DropDownPosition.LeftOfExclusionRect
                        Else
                            dropPosition = DropDownPosition.BelowExclusionRect
                        End If

                        ' Calculate the exclusion rect.
                        '
                        If Not drawnWithoutMargin Then
                            ' The exclusion rectangle is adjusted for the drop position only in
                            ' styles drawn with a margin.
                            rootItemRect = PopupToolUIElement.GetMenuDropDownExclusionRect(rootItemRect, dropPosition)
                        End If

                        popupTool.DropDown(parent, locationOnCtrl, rootItemRect, dropPosition, False, True, False, Not Me.Customizing, Nothing)
                    End If

                End If

                ' see if we can drag this tool
                '
                If e.Button = MouseButtons.Left AndAlso tool.IsSpecialTool = False Then
                    Me.OnDragToolBegin(tool)
                ElseIf e.Button = MouseButtons.Left AndAlso Me.CustomizeDialog IsNot Nothing AndAlso TypeOf tool Is TaskPaneToolbarMenuTool Then
                    Me.CustomizeDialog.SetCapture(True)
                End If

            Else
                ' Close any open toolbar dropdowns
                If tool.OwningToolbarInternal.ToolbarType = ToolbarType.PopupMenu OrElse tool.OwningToolbarInternal.ToolbarType = ToolbarType.TaskPaneHeader Then
                    Me.CloseAllOpenToolbarSubmenus()
                End If

                If e.Button = MouseButtons.Right Then

                    'Display the context menu
                    '
                    Dim screenPos As Point

                    screenPos = element.Control.PointToScreen(New Point(e.X, e.Y))

                    If Not Me.CustomizeDialog Is Nothing Then
                        Me.CustomizeDialog.DisplayToolContextMenu(tool, screenPos)
                    End If

                End If

                If e.Button = MouseButtons.Left Then

                    ' If this item has an adjustable area then 
                    ' the user wants to resize this tool.
                    '
                    If element.PointInAdjustableArea(toolbarPoint) Then
                        Me.OnResizeToolBegin(tool, Me.ElementEdgeContainingPoint(element, toolbarPoint))
                    Else
                        Me.OnDragToolBegin(tool)
                    End If
                End If

            End If

            Return True

        End Function

#End Region

#Region "RaiseMouseHookEvent"

		Friend Shared Sub RaiseMouseHookEvent( ByVal e As MouseHookEventArgs )
			' Shared across all managers. It is a no-op with no handlers, and the sender is always
			' Nothing.
			If Not mouseHookDelegate Is Nothing Then
				mouseHookDelegate.Invoke(Nothing, e)
			End If
		End Sub

#End Region

#Region "RefreshStatusBarText"

		Private Sub RefreshStatusBar()

			' In design mode or without a container the status bar is left as it is.
			If Me.IsDesignMode OrElse Me.DockWithinContainer Is Nothing Then
				Return
			End If

			Dim autoSense As Boolean = False
			Dim statusText As String = Nothing

			' While customizing, the text is blanked. With an active tool, its tooltip text is
			' shown. Otherwise AutoSense is turned on and the existing text is left alone.
			If Me.Customizing Then
				statusText = String.Empty
			ElseIf Not Me.ActiveTool Is Nothing Then
				statusText = Me.ActiveTool.ToolTipTextResolved
			Else
				autoSense = True
			End If

			Dim statusBar As IStatusBar

			' Only status bars placed directly in DockWithinContainer are updated, not nested
			' ones.
			For Each ctrl As Control In Me.DockWithinContainer.Controls
				statusBar = TryCast(ctrl, IStatusBar)

				If Not statusBar Is Nothing Then
					statusBar.AutoSense = autoSense

					If Not autoSense Then
						statusBar.StatusText = statusText
					End If
				End If
			Next ctrl

		End Sub

#End Region

#Region "RemoveToolbarFromDockArea"

		Friend Sub RemoveToolbarFromDockArea( ByVal toolbar As UltraToolbar )
			If toolbar.DockedPosition = DockedPosition.Floating Then
				Dim win As FloatingToolbarWindowBase = Me.GetFloatingWindow(toolbar)

				If Not win Is Nothing Then

					' If we are dragging then just reparent but 
					' don't whack the floating window
					If Me.IsToolbarBeingDragged(toolbar) Then
						Me.TransferToolbarDragMouseCapture(Me.GetToolbarDockArea(toolbar))
						win.DockArea.ReparentContainedControls(toolbar, False)

						' The pager is destroyed only if the toolbar is still marked Floating
						' after being reparented.
						If toolbar.DockedPosition = DockedPosition.Floating Then
							Me.DestroyPagerControlForToolbar(toolbar, win.DockArea)
						End If

						' Activate the form before hiding the floating window
						' if the floating window is the active form.
						Try
							If win Is System.Windows.Forms.Form.ActiveForm Then

								Me.ActivateForm()
							End If
						Catch
							Me.ActivateForm()
						End Try

						win.Hide()

						Return
					End If

					' Set the floating location before calling dock area's RemoveToolbar which
					' may destroy the toolbar. When the toolbar is destroyed it's floating location
					' is reset.
					toolbar.InternalSetFloatingLocation( win.Location )
					toolbar.InternalSetFloatingSize( win.DockArea.Size )

					win.DockArea.RemoveToolbar(toolbar)
					win.Close()
					win.Dispose()

				End If

			Else

				' DockedPosition is used directly as an index into dockAreas. A missing dock area
				' makes this a no-op.
				Dim index As Integer = CInt(toolbar.DockedPosition)
				If Nothing Is Me.dockAreas(index) Then
					Exit Sub
				End If
				Me.dockAreas(index).RemoveToolbar(toolbar)

			End If
		End Sub

#End Region

#Region "ShouldActivateToolControlAndForm"

		''' <summary>
		''' Returns whether or not the control and form should be activated when clicking the tool.
		''' </summary>
		''' <param name="tool">The tool to check.</param>
		''' <returns>True if the control/form should be activated; false otherwise.</returns>
		Friend Shared Function ShouldActivateToolControlAndForm( ByVal tool As ToolBase ) As Boolean
			' Task pane tools never activate the control or form.
			If TypeOf tool Is TaskPaneTool Then
				Return False
			End If

			Dim container As PopupControlContainerTool = TryCast(tool, PopupControlContainerTool)

			If container Is Nothing Then
				Return True
			End If

			' A hosted control that cannot take focus and has no children cannot be activated. A
			' container with no control still returns True.
			If container IsNot Nothing AndAlso container.Control IsNot Nothing AndAlso Not container.Control.CanSelect AndAlso Not container.Control.HasChildren Then
				Return False
			End If

			Return True
		End Function

#End Region

#End Region

	End Class

End Namespace
