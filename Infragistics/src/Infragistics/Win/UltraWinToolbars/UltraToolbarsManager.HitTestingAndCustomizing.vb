Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.Pager

Namespace Infragistics.Win.UltraWinToolbars

	Partial Public Class UltraToolbarsManager
		Inherits UltraComponentControlManagerBase
		Implements Infragistics.Shared.IUltraLicensedComponent,
					ISupportInitialize,
					IToolsCollectionOwner,
					IExtenderProvider,
					IMessageFilter,
					IImageListProvider,
					IPopupItemProvider

		#Region "Methods"

		#Region "Public Methods"
		#End Region ' Public Methods

		#Region "Internal Methods"

		#Region "ToolFromPoint"

		''' <summary>
		''' Maps a screen point to a tool. Dock areas are tried first, then open popup menus. Any
		''' failure, including a hit with no element, yields Nothing rather than an exception.
		''' </summary>
		Public Function ToolFromPoint( ByVal point As Point ) As ToolBase
			Try
				Dim area As ControlUIElementBase = Me.DockAreaElementFromScreenPoint( point )

				If Not area Is Nothing Then
					Dim ctrl As Control = area.Control

					' A control that is missing or disposing cannot convert coordinates, so there
					' is no tool to report.
					If ctrl Is Nothing OrElse _
						ctrl.IsDisposed OrElse _
						ctrl.Disposing Then
						Return Nothing
					End If

					Dim point2 As Point = ctrl.PointToClient( point )

					' Get the tool of the element that contains the passed in point.
					Dim element As UIElement = area.ElementFromPoint( point2 )
					Dim tool As Object = element.GetContext( GetType( ToolBase ), True )
					Return TryCast(tool, ToolBase)
				Else
					' Popups are walked in collection order, with no bounds test. A popup counts
					' only if the walk up from its hit element reaches a menu item element.
					For Each popup As PopupControlBase In Me.PopupControls
						' A popup whose only child is a toolbars dock area holds no menu items, so
						' it is skipped.
						If popup.Controls.Count = 1 AndAlso _
							popup.Controls(0).GetType() Is GetType(UltraToolbarsDockArea) Then
							Continue For
						End If

						Dim controlElement As ControlUIElementBase = popup.ControlElement

						If Not controlElement Is Nothing Then

							Dim ctrl As Control = controlElement.Control

							If Not ctrl Is Nothing AndAlso Not (ctrl.IsDisposed) AndAlso Not (ctrl.Disposing) Then
								Dim point2 As Point = ctrl.PointToClient( point )

								' Walk up the element heirarchy looking for a PopupMenuItemUIElement
								' that contains the passed in point.
								'
								Dim element As UIElement = controlElement.ElementFromPoint( point2 )

								' The type match is exact, so elements derived from
								' PopupMenuItemUIElement are passed over, not matched.
								While element IsNot Nothing AndAlso element.GetType() IsNot GetType(PopupMenuItemUIElement)
									element = element.Parent
								End While

								If element IsNot Nothing AndAlso element.GetType() Is GetType(PopupMenuItemUIElement) Then
									Return DirectCast( element, PopupMenuItemUIElement ).MenuItem.Tool
								End If
							End If
						End If
					Next
				End If
			Catch
				' We don't expect to get an exception 
				' but just to be safe, return null.
				'
				Return Nothing
			End Try

			Return Nothing
		End Function

		#End Region '	ToolFromPoint

		#Region "ToolbarFromPoint"

		''' <summary>
		''' Only dock areas are searched. When no dock area is under the point the result is
		''' Nothing, even if a popup is there.
		''' </summary>
		Public Function ToolbarFromPoint( ByVal point As Point ) As UltraToolbar
			Try
				Dim area As ControlUIElementBase = Me.DockAreaElementFromScreenPoint( point )

				If Not area Is Nothing Then
					Dim ctrl As Control = area.Control

					If ctrl Is Nothing OrElse _
						ctrl.IsDisposed OrElse _
						ctrl.Disposing Then
						Return Nothing
					End If

					Dim point2 As Point = ctrl.PointToClient( point )

					' Walk up the element heirarchy looking for a toolbar element 
					' that contains the passed in point.
					Dim element As UIElement = area.ElementFromPoint( point2 )

					' Take into acount task pane toolbars.
					'
					Dim toolbar As UltraToolbar = Nothing
					' Stops at the nearest ancestor that is a toolbar or task pane toolbar
					' element.
					While Not element Is Nothing
						If TypeOf element Is ToolbarUIElement Then
							toolbar = DirectCast(element, ToolbarUIElement).Toolbar
						ElseIf TypeOf element Is TaskPaneToolbarUIElement Then
							toolbar = DirectCast(element, TaskPaneToolbarUIElement).Toolbar
						End If

						If Not toolbar Is Nothing Then Exit While
						element = element.Parent
					End While

					' If the toolbar is a task pane toolbar, then get the parent task pane toolbar
					' and return that instead.
					'
					If Not toolbar Is Nothing AndAlso Not toolbar.OwningTaskPaneToolbar Is Nothing Then
						Return toolbar.OwningTaskPaneToolbar
					End If

					Return toolbar
				End If
			Catch
				' We don't expect to get an exception 
				' but just to be safe, return null.
				'
				Return Nothing
			End Try

			Return Nothing
		End Function

		#End Region ' ToolbarFromPoint

		#Region "UIElementFromPoint"

		''' <summary>
		''' Unlike ToolFromPoint, a dock area whose control is unusable does not end the search.
		''' Control falls through to the popups.
		''' </summary>
		Public Function UIElementFromPoint( ByVal point As Point ) As UIElement
			Try
				Dim areaElement As ControlUIElementBase = Me.DockAreaElementFromScreenPoint( point )
				If (Not areaElement Is Nothing) Then
					Dim ctrl As Control = areaElement.Control

					If ctrl IsNot Nothing AndAlso Not ctrl.IsDisposed AndAlso Not ctrl.Disposing Then
						Dim pt As Point = ctrl.PointToClient(point)
						Return areaElement.ElementFromPoint(pt)
					End If
				End If

				' Order the collection in reverse so we start with the popups with the highest z-order first.
				For i As Integer = Me.PopupControls.Count - 1 To 0 Step -1
					Dim popup As PopupControlBase = TryCast(Me.PopupControls(i), PopupControlBase)

					If popup Is Nothing Then
						Continue For
					End If

					Dim controlElement As ControlUIElementBase = popup.ControlElement

					If controlElement IsNot Nothing Then
						Dim ctrl As Control = controlElement.Control
						If Not ctrl Is Nothing AndAlso Not (ctrl.IsDisposed) AndAlso Not (ctrl.Disposing) Then
							' Popup bounds are converted to screen coordinates so they can be
							' tested against the screen point before hit testing.
							Dim rect As Rectangle = ctrl.RectangleToScreen(controlElement.Rect)

							If rect.Contains(point) Then
								Dim point2 As Point = ctrl.PointToClient( point )

								Return controlElement.ElementFromPoint( point2 )
							End If
						End If
					End If
				Next
			Catch
				Return Nothing
			End Try

			Return Nothing
		End Function

		#End Region ' UIElementFromPoint

		#Region "UnRegisterCustomToolType"

		''' <summary>
		''' Returns False when the id was never registered or removal failed, and True otherwise.
		''' </summary>
		Public Shared Function UnRegisterCustomToolType( ByVal toolID As Guid ) As Boolean
			' This membership test runs outside the lock. Only the removal itself is serialized on
			' the shared ToolTypes object.
			If ToolTypes.Contains( toolID ) = False Then
				Return False
			End If

			Try
				Threading.Monitor.Enter( ToolTypes )
				Try
					ToolTypes.Remove( toolID )
				Finally
					Threading.Monitor.Exit( ToolTypes )
				End Try
			Catch ex As Exception
				' Errors propagate only when the executable path is empty. Otherwise they are
				' reported as a False result.
				If System.Windows.Forms.Application.ExecutablePath = String.Empty Then
					Throw ex
				Else
					Return False
				End If

			End Try

			Return True
		End Function

		#End Region ' UnRegisterCustomToolType

		#Region "ActivateForm"

		''' <summary>
		''' Does nothing in design mode, or when no form can be found.
		''' </summary>
		Friend Sub ActivateForm()
			If Me.IsDesignMode = True Then Exit Sub

			' Make the container form active if it isn't already
			Dim frm As Form = FindForm()

			If Not frm Is Nothing Then
				Try
					' Window activation runs under an asserted UIPermission for safe top-level
					' windows. Any failure to activate is ignored.
					Dim perm As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.SafeTopLevelWindows)
					perm.Assert()

					frm.Activate()
				Catch
				End Try
			End If
		End Sub

		#End Region ' ActivateForm

		#Region "AddToolbarToDockArea"

		''' <summary>
		''' Puts a toolbar into the dock area for its DockedPosition, or into a floating window when
		''' it is floating.
		''' </summary>
		Friend Sub AddToolbarToDockArea( ByVal toolbar As UltraToolbar )
			' In the designer without a container, any leftover dock areas are destroyed and no
			' toolbar is placed.
			If MyBase.DesignMode AndAlso Me._dockWithinContainer Is Nothing Then
				' We can get here with design-mode code if this 
				' component was connected to a form and then the 
				' dockwithincontainer property had the value 
				' cleared out.
				'
				If Not dockAreas(0) Is Nothing OrElse _
					 Not dockAreas(1) Is Nothing OrElse _
					 Not dockAreas(2) Is Nothing OrElse _
					 Not dockAreas(3) Is Nothing Then
					Me.DestroyDockingAreas()
				End If
				Return
			End If

			If toolbar.DockedPosition = DockedPosition.Floating Then
				toolbar.ResetToolDockedSettings()

				' If the toolbar is already in the process of being redocked then we have 
				' special logic that should skip the way we would otherwise handle this.
				'
				If Me.IsToolbarBeingDragged(toolbar) AndAlso Me.floatingWindowBeingDragged IsNot Nothing Then
					Me.floatingWindowBeingDragged.DockArea.ReparentContainedControls(toolbar, True)

					If TypeOf toolbar Is UltraTaskPaneToolbar Then
						Me.floatingWindowBeingDragged.DockArea.DirtyChildElements()
						Me.floatingWindowBeingDragged.DockArea.PerformLayout()
					End If
					Me.floatingWindowBeingDragged.ShowNoActivate()
					Exit Sub
				End If

				' Add a window to hold the toolbar.
				Dim floatingWindow As FloatingToolbarWindowBase = Me.GetFloatingWindow( toolbar )

				' An existing floating window for this toolbar is left as it is. Only a new window
				' is hooked up, registered and shown.
				If floatingWindow Is Nothing Then
					floatingWindow = Me.CreateFloatingToolbarWindow( toolbar )

					' This is needed for when we try to floating from within code.
					'
					If Not floatingWindow Is Nothing Then
						' Closed and Disposed are hooked so the manager learns when the window
						' goes away.
						AddHandler floatingWindow.Closed, AddressOf OnFloatingWindowClosed
						AddHandler floatingWindow.Disposed, AddressOf OnFloatingWindowDisposed

						Me.FloatingWindows.Add( floatingWindow )

						' This should be 0, 0 so that CheckToolbarPosition does
						' not reset it to 0, 1.
						'
						Dim rc As RowCol = floatingWindow.DockArea.AddToolbar( toolbar, 0, 0 )

						If Me.IsToolbarBeingDragged(toolbar) Then
							Me._floatingWindowBeingDragged = floatingWindow
						End If

						floatingWindow.ShowNoActivate()
					End If
				End If

				Return
			End If

			' Add the toolbar to the dock area of its docked position and set
			' its row and column there.
			'
			Dim position As Integer = CInt(toolbar.DockedPosition)

			' Nothing is placed until the dock area toolbars are initialized and the area exists.
			' Nothing is placed during initialization either.
			If Not Me.dockAreaToolbarsInitialized OrElse Me.dockAreas(position) Is Nothing OrElse Me._initializing Then
				Return
			End If

			' AddToolbar may place the toolbar at a different row or column than requested, so the
			' actual slot is written back.
			Dim dockedRowCol As RowCol = Me.dockAreas(position).AddToolbar( toolbar, toolbar.DockedRow, toolbar.DockedColumn )
			toolbar.InternalSetDockedRow( dockedRowCol.Row )
			toolbar.InternalSetDockedColumn( dockedRowCol.Col )

			If TypeOf toolbar Is UltraTaskPaneToolbar AndAlso Me.IsToolbarBeingDragged(toolbar) Then
				Me.dockAreas(position).ReparentContainedControls(toolbar, True)
				Me.dockAreas(position).DirtyChildElements()
			End If

		End Sub 'AddToolbarToDockArea

		#End Region ' AddToolbarToDockArea

		#Region "CanControlBeDockWithinContainer"

		''' <summary>
		''' Returns allowNullControl for Nothing. Otherwise the candidate must be a Control, must
		''' not be a docking area itself, and must be an IContainerControl or a ScrollableControl.
		''' </summary>
		Friend Function CanControlBeDockWithinContainer( ByVal controlCandidate As [Object], ByVal allowNullControl As Boolean ) As Boolean
			If controlCandidate Is Nothing Then
				Return allowNullControl
			ElseIf Not TypeOf controlCandidate Is Control Then
				Return False
			ElseIf TypeOf controlCandidate Is UltraWinDock.IDockingArea Then
				Return False
			ElseIf Not TypeOf controlCandidate Is IContainerControl AndAlso Not TypeOf controlCandidate Is ScrollableControl Then
				Return False
			Else
				' If this control is already used to dockin within another
				' toolbar manager then return false.
				'
				Dim host As IDesignerHost = Me.DesignerHost

				' The check for another manager runs only in the designer and only when it is not
				' loading, so during load a shared container is not rejected.
				If Not host Is Nothing AndAlso Not host.Loading AndAlso Not host.Container Is Nothing Then
					For i As Integer = 0 To host.Container.Components.Count - 1
						Dim manager As UltraToolbarsManager = TryCast(host.Container.Components(i), UltraToolbarsManager)

						If Not manager Is Nothing AndAlso Not Me Is manager AndAlso manager.DockWithinContainer Is controlCandidate Then
							Return False
						End If
					Next
				End If
			End If

			Return True
		End Function

		#End Region ' CanControlBeDockWithinContainer

		#Region "CheckActiveForm"

		''' <summary>
		''' Runs when the form is not active. It leaves edit mode, closes popups, hides floating
		''' windows, releases toolbar capture and deactivates the active tool.
		''' </summary>
		Friend Sub CheckActiveForm()
			Try
				If IsFormActive = True Then Exit Sub
				' If the user clicked the arrow, the parent won't be the active form until the dropdown is shown again.
				' We shouldn't try to close popups at this point (the popup is from the tool, not from popups off the
				' toolbars)
				If isUnhidingTearawayDropdown Then Exit Sub

				' Edit mode is left before popups close, so an editor inside a popup ends editing
				' while its popup still exists.
				ForceExitEditMode()

				' Close all popups.
				' 
				Me.PopupManager.CloseAllPopups()

				ShowFloatingWindows( False )

				' Go through the property as it does some other stuff as well.
				'
				Me.ToolbarWithCapture = Nothing

				' Also... de-activate the currently active tool.
				If Not activeTool Is Nothing Then
					InternalSetActiveTool( Nothing, False, False )
				End If
			Catch ' Ignore any exceptions.
			End Try
		End Sub 'CheckActiveForm

		#End Region ' CheckActiveForm

		#Region "CheckFloatingToolbarFadeTimerState"

		Friend Sub CheckFloatingToolbarFadeTimerState()
			' The fade timer runs only at runtime, after initialization, with no mdiParentManager,
			' outside customize mode, with a positive fade delay and with the form active. Any
			' other state stops it.
			If False = Me.IsDesignMode AndAlso _
				Me.Initialized AndAlso _
				Me.mdiParentManager Is Nothing AndAlso _
				False = Me.Customizing AndAlso _
				0 < Me.floatingToolbarFadeDelay AndAlso _
				True = Me.IsFormActive Then

				Me.FloatingToolbarFadeTimer.Enabled = True
			Else
				Me.FloatingToolbarFadeTimer.Enabled = False

				' Notify the floating windows.
				'
				Me.NotifyFloatingWindowsOfToolbarFadeTimerChange()
			End If
		End Sub 'CheckFloatingToolbarFadeTimerState

		#End Region ' CheckFloatingToolbarFadeTimerState

		#Region "CloseAllOpenToolbarSubmenus"

		Friend Sub CloseAllOpenToolbarSubmenus()
			Dim toolBar As UltraToolbar
			For Each toolBar In Me.Toolbars
				toolBar.CloseOpenSubmenuTools( Nothing )
			Next toolBar
		End Sub 'CloseAllOpenToolbarSubmenus

		#End Region ' CloseAllOpenToolbarSubmenus

		#Region "CreateToolbarPagerControl"

		''' <summary>
		''' Returns Nothing for a missing or disposed toolbar. Otherwise there is at most one pager
		''' control per toolbar, created on first request.
		''' </summary>
		Friend Function CreateToolbarPagerControl(ByVal toolbar As UltraTaskPaneToolbar) As UltraPagerContentControl
			If Nothing Is toolbar OrElse toolbar.Disposed Then
				Return Nothing
			End If

			Dim pagerControl As UltraPagerContentControl = Me.GetToolbarPagerControl(toolbar)

			If Nothing Is pagerControl Then
				pagerControl = New UltraPagerContentControl()

				' This list ensures that only 1 pager control exists for the task pane toolbars. 
				' This also allows us to have a specific entry for each so that we can easily unhook it.
				' 
				Me.ToolbarPagerControlList.Add(toolbar, pagerControl)

				' OnPagerControlCreated fires only when the control is newly created, not on later
				' lookups.
				toolbar.OnPagerControlCreated(pagerControl)
			End If

			Return pagerControl
		End Function

		#End Region ' CreateToolbarPagerControl

		#Region "CustomizingTool"

		Friend Function CustomizingTool( ByVal tool As ToolBase ) As Boolean
			' Uses Equals, not reference identity, to compare with the tool being customized.
			Return Me.Customizing AndAlso _
				Not Me.ToolBeingCustomized Is Nothing AndAlso _
				Me.ToolBeingCustomized.Equals( tool )
		End Function

		#End Region 'CustomizingTool

		#Region "DarkenColor"

		Friend Shared Function DarkenColor( ByVal color As Color ) As Color
			Return UltraToolbarsManager.DarkenColor( color, 5 )
		End Function

		''' <summary>
		''' Lowers each color channel by amount and clamps it at 0, keeping alpha. For example, R
		''' 10, G 3, B 200 with amount 5 gives 5, 0, 195. Only the lower bound is clamped, so amount
		''' is expected to be non-negative.
		''' </summary>
		Friend Shared Function DarkenColor( ByVal color As Color, ByVal amount As Integer ) As Color
			Return Color.FromArgb( _
				 color.A, _
				 Math.Max( color.R - amount, 0 ), _
				 Math.Max( color.G - amount, 0 ), _
				 Math.Max( color.B - amount, 0 ) _
				 )
		End Function

		#End Region ' DarkenColor

		#Region "DirtyAllElements"

		Friend Sub DirtyAllElements()
			Me.DirtyChildElements()
		End Sub 'DirtyAllElements

		#End Region ' DirtyAllElements

		#Region "DisplayToolTip"

		#Region "DisplayToolTip( ToolBase )"

		''' <summary>
		''' For example, "Save" with shortcut "Ctrl+S" shows "Save (Ctrl+S)". Label tools never show
		''' their shortcut.
		''' </summary>
		Friend Sub DisplayToolTip( ByVal tool As ToolBase )
			' Show shortcuts in tooltips appended to the tooltip of the tool.
			'
			Dim tt As New System.Text.StringBuilder()
			tt.Append( tool.ToolTipTextResolved )

			If Me.ShowShortcutsInToolTips AndAlso tool.SharedProps.ShortcutString.Length > 0 AndAlso _
				Not TypeOf tool Is LabelTool Then
				tt.Append( " (" )
				tt.Append( tool.SharedProps.ShortcutString )
				tt.Append( ")" )
			End If

			' With neither tooltip text nor a shortcut, nothing is shown.
			If tt.Length = 0 Then
				Return
			End If

			' Base the decision of which tooltip to show on the
			' submenu that is open rather than on what the mouse is over.
			'
			Dim currPopup As PopupControlBase = Me.CurrentPopupControl

			' While a popup with a menu agent is open, tooltips are limited to tools that belong
			' to that popup. Tools elsewhere get none.
			If Not currPopup Is Nothing AndAlso _
				  Not currPopup.MenuAgent Is Nothing Then

				Dim menuAgent As MenuAgentBase = currPopup.MenuAgent

				' If the toolbar is bumped tools toolbar then we
				' should show the tooltip for the associated bumped tool.
				'
				If Not menuAgent.BumpedToolsToolbar Is Nothing Then
					If tool.OwnerInternal Is menuAgent.BumpedToolsToolbar Then
						Me.DisplayToolTip( tt.ToString() )
						Return
					End If

					Return
				End If

				If tool.OwnerInternal Is menuAgent.PopupTool Then
					Me.DisplayToolTip( tt.ToString() )
					Return
				ElseIf Not menuAgent.PopupTool Is Nothing AndAlso _
					  menuAgent.PopupTool.HasPopupToolbar AndAlso _
					  tool.OwnerInternal Is menuAgent.PopupTool.PopupToolbar Then
					Me.DisplayToolTip( tt.ToString() )
					Return
				End If

				Return
			End If

			Me.DisplayToolTip( tt.ToString() )
		End Sub 'DisplayToolTip

		#End Region ' DisplayToolTip( ToolBase )

		#Region "DisplayToolTip( String )"

		''' <summary>
		''' Shows nothing when tooltips are off, the text is empty, or a tool is being edited.
		''' </summary>
		Friend Sub DisplayToolTip( ByVal text As String )
			If Not Me.ShowToolTipsResolved Then
				Return
			End If

			If text.Length = 0 Then
				Return
			End If

			' If the tool is being edited then don't show tooltips.
			' 
			If Not Me.ToolBeingEdited Is Nothing Then
				Return
			End If

			' The ToolTip class trims the text if the right margin is >= 1
			' Therefore, if we are doing multi-line test, then the new line
			' is being trimmed. However, we can't simply check for one space
			' because the text could end in a space and the text was getting cut-off.
			'
			' Set the right margin so that it takes into consideration padding 
			' if more than one word.
			'
			Dim trimmedText As String = text.Trim()

			' A margin of 1 is used only for a single word with no trailing space. Any text with
			' an inner or trailing space uses 0, so trimming cannot cut it.
			If -1 = trimmedText.IndexOf(" ") AndAlso _
				Not text.EndsWith(" ") Then
				Me.ToolTip.RightMargin = 1
			Else
				Me.ToolTip.RightMargin = 0
			End If

			Me.ToolTip.ToolTipText = text

			' Use the default system colors instead of hardcoded colors.
			'
			Me.ToolTip.BackColor = SystemColors.Info
			Me.ToolTip.ForeColor = SystemColors.InfoText

			Me.ToolTip.InitialDelay = 0
			Me.ToolTip.AutoPopDelay = 0
			Me.ToolTip.BorderStyle = ToolTipBorderStyle.Raised

			Dim normalFont As New Font( "Tahoma", 8.0F )
			Me.ToolTip.Font = normalFont
			normalFont.Dispose()

			' If DockWithinContainer is Nothing, the owner is simply not set.
			Try
				' Setting owner of a tooltip is not crucial. If there's a problem with it, simply don't use it.
				' 
				Me.ToolTip.Owner = Me.DockWithinContainer.FindForm()
			Catch
			End Try

			' Show the tooltip at the cursor position.
			'
			Dim showPoint As Point = System.Windows.Forms.Cursor.Position
			' Position it a little below the cursor.
			showPoint.Offset( 0, 20 )
			Me.ToolTip.Show( showPoint, Me.RightAlignedMenusResolved )
		End Sub 'DisplayToolTip

		#End Region ' DisplayToolTip(string)

		#End Region ' DisplayToolTip

		#Region "DockAreaInitialized"

		''' <summary>
		''' Docked areas are stored by their numeric position. Their toolbars are added now unless
		''' the manager is still initializing, in which case they are added later.
		''' </summary>
		Friend Sub DockAreaInitialized( ByVal dockArea As UltraToolbarsDockArea )
			If dockArea.DockedPosition <> DockedPosition.Floating Then
				Me.dockAreas( CInt(dockArea.DockedPosition) ) = dockArea

				' If the manager has not yet been initialized then we don't want to
				' initialize the toolbars here. They will be initialized once the
				' manager has been initialized.
				'
				If Not Me.Initializing Then
					' Add the toolbars if not initialized. AddToolbarsToDockArea checks for that.
					Me.AddToolbarsToDockArea( dockArea.DockedPosition )
				End If
			ElseIf Not Me.Initialized Then
				If Me.cachedDockAreas Is Nothing Then Me.cachedDockAreas = New ArrayList()
				Me.cachedDockAreas.Add( dockArea )
			End If
		End Sub 'DockAreaInitialized

		#End Region ' DockAreaInitialized

		#Region "DragToolCancelled"

		Friend Sub DragToolCancelled()
			' Runs only while a tool drag is active. DragCancelled is set before OnDragToolEnd so
			' the end handling sees the drag as cancelled.
			If Me.toolBeingDragged IsNot Nothing AndAlso Me._toolDragPointInfo IsNot Nothing Then
				Me.ToolDragPointInfo.DragCancelled = True
				Me.OnDragToolEnd()
			End If
		End Sub

		#End Region ' DragToolCancelled

		#Region "DrawToolDragInsertionPoint"

		Friend Shared Sub DrawToolDragInsertionPoint(ByVal drawVerticalInsertionPoint As Boolean, ByVal drawAtFarEnd As Boolean, ByVal element As UIElement, ByRef drawParams As UIElementDrawParams)
			Dim irect As Rectangle = element.Rect

			Dim x, zz As Integer
			Dim linePoints() As Point
			Dim arrowPoints() As Point

			If drawVerticalInsertionPoint Then

				linePoints = New Point( 1 ) {New Point(irect.Left + 3, irect.Top), New Point(irect.Left + 3, irect.Bottom)}

				' The points form four segments, drawn as pairs 0-1, 2-3, 4-5 and 6-7. These are
				' two tapering caps at each end, 6 and 4 pixels wide.
				arrowPoints = New Point( 7 ) {New Point(irect.Left, irect.Top), New Point(irect.Left + 5, irect.Top), New Point(irect.Left + 1, irect.Top + 1), New Point(irect.Left + 4, irect.Top + 1), New Point(irect.Left, irect.Bottom - 1), New Point(irect.Left + 5, irect.Bottom - 1), New Point(irect.Left + 1, irect.Bottom - 2), New Point(irect.Left + 4, irect.Bottom - 2)}


				If drawAtFarEnd Then

					' Offset all the x coordinates to the far end of the control
					x = 0
					While x < 2
						linePoints(x).Offset(irect.Width - 6, 0)
						x += 1
					End While

					' Offset all the x coordinates to the far end of the control
					x = 0
					While x < 8
						arrowPoints(x).Offset(irect.Width - 6, 0)
						x += 1
					End While
				End If

			Else
				linePoints = New Point( 1 ) {New Point(irect.Left, irect.Top + 3), New Point(irect.Right, irect.Top + 3)}

				arrowPoints = New Point( 7 ) {New Point(irect.Left, irect.Top), New Point(irect.Left, irect.Top + 5), New Point(irect.Left + 1, irect.Top + 1), New Point(irect.Left + 1, irect.Top + 4), New Point(irect.Right - 1, irect.Top), New Point(irect.Right - 1, irect.Top + 5), New Point(irect.Right - 2, irect.Top + 1), New Point(irect.Right - 2, irect.Top + 4)}


				If drawAtFarEnd Then


					' Offset all the y coordinates to the far end of the control
					x = 0
					While x < 2
						linePoints(x).Offset(0, irect.Height - 6)
						x += 1
					End While

					' Offset all the y coordinates to the far end of the control
					x = 0
					While x < 8
						arrowPoints(x).Offset(0, irect.Height - 6)
						x += 1
					End While
				End If

			End If

			' Make the line 2 pixels wide.
			Dim linePen As Pen = Utilities.CreatePen(SystemColors.ControlText, 2.0F)

			' Draw the insertion point.
			drawParams.Graphics.DrawLine( linePen, linePoints(0), linePoints(1) )

			' Dispose of the pen.
			linePen.Dispose()

			' Steps by 2 so each pair is one segment. The arrays must keep an even length of 8.
			zz = 0
			While zz < 8
				drawParams.Graphics.DrawLine( SystemPens.ControlText, arrowPoints(zz), arrowPoints(zz + 1) )
				zz += 2
			End While
		End Sub

		#End Region ' DrawToolDragInsertionPoint

		#Region "DrawToolSelectionRect"

		Friend Sub DrawToolSelectionRect(ByVal element As UIElement, ByRef drawParams As UIElementDrawParams, ByVal associatedTool As ToolBase)
			Dim irect As Rectangle = element.Rect
			' Shrunk by one pixel on each side so the 2 pixel pen stays within the element.
			irect.Inflate(-1, -1)

			' Do NOT draw the selection rect if we're drawing the insertion point!
			If Me.ShouldDisplayInsertionPoint(associatedTool, element) Then
				Return
			End If

			Me.DrawToolSelectionRect(irect, drawParams)
		End Sub

		''' <summary>
		''' Nothing is drawn while a tool is being resized.
		''' </summary>
		Friend Sub DrawToolSelectionRect(ByVal rect As Rectangle, ByRef drawParams As UIElementDrawParams)
			' Only draw if we aren't resizing.
			If Me.toolBeingResized Is Nothing Then
				' Make the line 2 pixels wide.
				Dim rectPen As Pen = Utilities.CreatePen(SystemColors.ControlText, 2.0F)

				drawParams.Graphics.DrawRectangle( rectPen, rect )

				' Dispose of the pen.
				rectPen.Dispose()
			End If
		End Sub

		#End Region ' DrawToolSelectionRect

		#Region "EnsureComponentIsSelectedInDesigner"

		Friend Sub EnsureComponentIsSelectedInDesigner()
			Dim selectorSvc As ISelectionService = TryCast(Me.GetService(GetType(ISelectionService)), ISelectionService)

			' Selection is replaced only when this component is not already the primary selection.
			If selectorSvc IsNot Nothing _
				AndAlso selectorSvc.PrimarySelection IsNot Me Then

				selectorSvc.SetSelectedComponents(New Object() {Me}, SelectionTypes.Replace)
			End If
		End Sub

		#End Region ' EnsureComponentIsSelectedInDesigner

		#Region "EnterCustomizeMode"
		''' <summary>
		''' Layout is suspended while every dock area switches to customize mode, then laid out
		''' once. Floating windows join only when the dialog shows the new tool placeholder.
		''' </summary>
		Friend Sub EnterCustomizeMode(ByVal dlg As Infragistics.Win.UltraWinToolbars.Design.IToolbarCustomizer)
			Me._customizeDialog = dlg
			Me._customizing = True
			Me.RefreshStatusBar()

			' DockWithinContainer is used without a null check here, unlike in ExitCustomizeMode.
			Me.DockWithinContainer.SuspendLayout()

			' Notify the dock areas that customizing has begun.
			Dim i As Integer
			For i = 0 To 3
				If Not Me.dockAreas(i) Is Nothing Then
					Me.dockAreas(i).OnBeginCustomizing()
				End If
			Next i
			If dlg.ShouldDisplayNewToolPlaceHolder Then
				For Each floatingWindow As FloatingToolbarWindowBase In Me.FloatingWindows
					floatingWindow.DockArea.OnBeginCustomizing()
				Next floatingWindow
			End If

			Me.DockWithinContainer.ResumeLayout(True)
			Me.DockWithinContainer.PerformLayout()

			' Send the notifications to the form and everything.
			'
			Me.NotifyToolsOfCustomizeModeChange()

			' Clear the toolbar from which a tool was dragged.
			'
			Me._toolbarWithCapture = Nothing

			' Make sure we exit the edit mode of any controls before we
			' customize.
			'
			Me.InternalSetActiveTool(Nothing, True, True)

			' These handlers must stay paired with the RemoveHandler calls in ExitCustomizeMode.
			' Otherwise an extra subscription stays attached.
			AddHandler DropDownManager.ActivationChanged, AddressOf Me.OnActivationChanged

			AddHandler Me.MouseHook, AddressOf Me.OnMouseHookMessageReceived

			' The dialog is told last, after the manager's state is fully in customize mode.
			dlg.OnEnterCustomizeMode(Me)
		End Sub
		#End Region

		#Region "ExitCustomizeMode"
		Friend Sub ExitCustomizeMode(ByVal dlg As Infragistics.Win.UltraWinToolbars.Design.IToolbarCustomizer)

			' Handlers are removed first so no hook or activation message arrives while the state
			' is being cleared.
			RemoveHandler DropDownManager.ActivationChanged, AddressOf Me.OnActivationChanged

			RemoveHandler Me.MouseHook, AddressOf Me.OnMouseHookMessageReceived

			If Me.customizeDialogHasCapture Then
				Me.SetCustomizeDialogCapture(False)
			End If

			' State is cleared before the dock areas are notified, so they see customize mode as
			' already off.
			Me._customizing = False
			Me._toolBeingCustomized = Nothing
			Me.menuItemBeingCustomized = Nothing
			Me._customizeDialog = Nothing
			' We can get here even though DockWithinContainer may be null.
			'
			If Not Me.DockWithinContainer Is Nothing Then
				Me.DockWithinContainer.SuspendLayout()
			End If

			' Notify the dock areas that customizing has ended.
			Dim i As Integer
			For i = 0 To 3
				If Not Me.dockAreas(i) Is Nothing Then
					Me.dockAreas(i).OnEndCustomizing()
				End If
			Next i
			If dlg.ShouldDisplayNewToolPlaceHolder Then
				Dim window As FloatingToolbarWindowBase
				For Each window In Me.FloatingWindows
					window.DockArea.OnEndCustomizing()
				Next window
			End If

			If Not Me.DockWithinContainer Is Nothing Then
				Me.DockWithinContainer.ResumeLayout(True)
				Me.DockWithinContainer.PerformLayout()
			End If

			Me.NotifyToolsOfCustomizeModeChange()
			Me.CloseAllOpenToolbarSubmenus()

			' Mark all elements as dirty prior to the next drawing pass.
			Me.DirtyChildElements()

			' We need to do this so the "Customizing..." text
			' doesn't stay, in case the status bar is showing.
			'
			Me.RefreshStatusBar()
			dlg.OnExitCustomizeMode()
		End Sub
		#End Region

		#Region "FindContainer"
		''' <summary>
		''' Lookup order: the form, then DockWithinContainer if it is a ContainerControl, then in
		''' the designer the first ContainerControl among the designer's components, then the
		''' nearest ContainerControl ancestor. Nothing is returned if all fail.
		''' </summary>
		Friend Function FindContainer() As System.Windows.Forms.ContainerControl
			Dim frm As Form = Me.FindForm()

			If Not frm Is Nothing Then
				Return frm
			End If

			If Nothing Is Me._dockWithinContainer Then
				Return Nothing
			ElseIf TypeOf _dockWithinContainer Is ContainerControl Then
				Return CType(_dockWithinContainer, ContainerControl)
			ElseIf Me.IsDesignMode Then
				' In the designmode, the dockWithinContainer may be a place holder
				' control and the actual container control the user wanted may be the 
				' parent (such as a panel for instance). In that case go through the
				' form's components and see if there are any usercontrols or forms on the
				' design surfaces and if so use it. 

				Dim container As ContainerControl = Nothing

				Dim designerHost1 As IDesignerHost = Me.DesignerHost

				Dim i As Integer
				For i = 0 To designerHost1.Container.Components.Count - 1

					container = TryCast(designerHost1.Container.Components(i), ContainerControl)

					If Not container Is Nothing Then
						Exit For
					End If
				Next i

				If Not container Is Nothing Then
					Return container
				End If
			End If

			Try
				Dim perm As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.SafeTopLevelWindows)
				perm.Assert()

				' Walking the parent chain runs under an asserted UIPermission. Any exception ends
				' the search with Nothing.
				Dim c As Control = _dockWithinContainer.Parent

				While Not c Is Nothing
					If TypeOf c Is ContainerControl Then
						Return CType(c, ContainerControl)
					End If

					c = c.Parent
				End While
			Catch ' We don't care what types of exception are raised.
			End Try

			Return Nothing
		End Function
		#End Region

		#Region "FindForm"
		Friend Function FindForm() As System.Windows.Forms.Form
			Return FindFormHelper(_dockWithinContainer)
		End Function

		''' <summary>
		''' Returns the control itself if it is a Form. Otherwise the form is found under an
		''' asserted UIPermission, and any failure gives Nothing.
		''' </summary>
		Private Shared Function FindFormHelper(ByVal controlOnForm As Control) As System.Windows.Forms.Form
			If Nothing Is controlOnForm Then
				Return Nothing
			End If

			If TypeOf controlOnForm Is Form Then
				Return TryCast(controlOnForm, Form)
			End If

			Try
				Dim perm As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.SafeTopLevelWindows)
				perm.Assert()

				Return controlOnForm.FindForm()

			Catch ' We don't care what types of exception are raised.
			End Try

			Return Nothing
		End Function
		#End Region

		#Region "ForceExitEditMode"

		Friend Sub ForceExitEditMode()
			Me.ForceExitEditMode(False)
		End Sub

		''' <summary>
		''' The active tool's editor takes precedence. The open quick customize menu's bumped tools
		''' are checked only when there is no active tool. With onlyIfFormIsInActive, editors on the
		''' active form keep editing.
		''' </summary>
		Friend Sub ForceExitEditMode(ByVal onlyIfFormIsInActive As Boolean)
			If Not Me.activeTool Is Nothing Then
				If Not Me.activeTool.Editor Is Nothing AndAlso _
					Me.activeTool.Editor.IsInEditMode AndAlso _
					Not (onlyIfFormIsInActive AndAlso Me.IsEditorOnActiveForm(Me.activeTool.Editor)) Then
					Me.activeTool.Editor.ExitEditMode(True, False)
				End If
			ElseIf Not Me.ToolbarWithCapture Is Nothing AndAlso _
				Me.ToolbarWithCapture.QuickCustomizeTool.IsOpen Then

				Dim qcAgent As QuickCustomizeAgent = TryCast(Me.ToolbarWithCapture.QuickCustomizeTool.MenuAgent, QuickCustomizeAgent)
				If Not qcAgent Is Nothing AndAlso Not qcAgent.BumpedToolsToolbar Is Nothing Then
					For Each tool As ToolBase In qcAgent.BumpedToolsToolbar.Tools
						If Not tool.Editor Is Nothing AndAlso tool.Editor.IsInEditMode Then
							If Not (onlyIfFormIsInActive AndAlso Me.IsEditorOnActiveForm(tool.Editor)) Then
								tool.Editor.ExitEditMode(True, False)
							End If
						End If
					Next
				End If
			End If
		End Sub

		#End Region ' ForceExitEditMode

		#Region "ForwardKeyDownToEditor"

		''' <summary>
		''' The flag is reset first, so a key up is forwarded only after a key down that this call
		''' marked as wanted.
		''' </summary>
		Friend Sub ForwardKeyDownToEditor(ByVal e As KeyEventArgs)
			Me.editorWantedLastKeyDown = False

			If Me.ToolBeingEdited Is Nothing OrElse Me.ToolBeingEdited.Editor Is Nothing OrElse Not Me.ToolBeingEdited.Editor.IsInEditMode Then Return

			' If the edit control has focus, then don't do
			' anything since the proper events would already
			' have been raised.
			'
			If Me.ToolBeingEdited.Editor.Focused Then Return

			If e.Handled Then Return

			' fire the OnEditor_KeyDown so we can provide 
			' default functionality 
			'
			Dim editor As EmbeddableEditorBase = Me.ToolBeingEdited.Editor

			' The manager's handler gets the first chance. The editor owner is raised only for
			' unhandled keys the editor takes as input keys.
			Me.OnEditor_KeyDown(editor, e)

			If e.Handled Then Return

			If editor.IsInputKey(e.KeyData) Then
				Me.editorWantedLastKeyDown = True
				Me.toolbarEditorOwner.RaiseKeyDown(e)
				e.Handled = True
			End If

		End Sub

		Friend Sub ForwardKeyPressToEditor(ByVal e As KeyPressEventArgs)
			If Me.ToolBeingEdited Is Nothing OrElse Me.ToolBeingEdited.Editor Is Nothing OrElse Not Me.ToolBeingEdited.Editor.IsInEditMode Then Return

			' If the edit control has focus, then don't do
			' anything since the proper events would already
			' have been raised.
			'
			If Me.ToolBeingEdited.Editor.Focused Then Return

			If e.Handled Then Return

			' fire the OnEditor_KeyPress so we can provide 
			' default functionality 
			'
			Me.OnEditor_KeyPress(Me.ToolBeingEdited.Editor, e)

			If e.Handled Then Return

			' Unlike key down, every unhandled key press is raised, without an input key check.
			Me.toolbarEditorOwner.RaiseKeyPress(e)
			e.Handled = True
		End Sub

		Friend Sub ForwardKeyUpToEditor(ByVal e As KeyEventArgs)
			' Only forward the key up if the editor wanted the last key down.
			If Not Me.editorWantedLastKeyDown Then
				Return
			End If

			' If the edit control has focus, then don't do
			' anything since the proper events would already
			' have been raised.
			'
			If Not Me.ToolBeingEdited Is Nothing AndAlso _
				Not Me.ToolBeingEdited.Editor Is Nothing AndAlso _
				Me.ToolBeingEdited.Editor.IsInEditMode AndAlso _
				Not Me.ToolBeingEdited.Editor.Focused AndAlso _
				Not e.Handled Then

				' fire the OnEditor_KeyUp so we can provide 
				' default functionality 
				'
				Dim editor As EmbeddableEditorBase = Me.ToolBeingEdited.Editor
				Me.OnEditor_KeyUp(Me.ToolBeingEdited.Editor, e)

				If Not e.Handled Then
					Me.toolbarEditorOwner.RaiseKeyUp(e)
					e.Handled = True
				End If
			End If

			' Reset the flag
			Me.editorWantedLastKeyDown = False
		End Sub
		#End Region ' ForwardKeyDownToEditor

		#Region "GetAppropriateResizeCursor"
		Friend Function GetAppropriateResizeCursor(ByVal element As UIElement, ByVal point As Point) As Cursor
			' Set the cursor accordingly.
			If Me.ElementEdgeContainingPoint(element, point) = ToolResizeEdges.Left OrElse Me.ElementEdgeContainingPoint(element, point) = ToolResizeEdges.Right Then
				' Change the mouse cursor to an resize cursor (left/right).
				Return Me.CustomizeToolResizeCursorEW
			Else
				' Change the mouse cursor to an resize cursor (up/down).
				Return Me.CustomizeToolResizeCursorNS
			End If
		End Function

		#End Region ' GetAppropriateResizeCursor

		#Region "GetChevronBitmap"
		Friend Function GetChevronBitmap(ByVal forUseOnToolbar As Boolean, ByVal toolBarIsVertical As Boolean) As Image
			Dim cachedBitmapIndex As UltraToolbarsManager.CachedBitmapIndex

			' Vertical toolbars use the down chevron and horizontal ones the right chevron. Menus
			' always use the down chevron. Size follows the toolbar or menu large image setting.
			If forUseOnToolbar = True Then
				' Show bitmap appropriate to the orientation of the toolbar.

				If toolBarIsVertical = True Then
					If Me.useLargeImagesOnToolbar Then
						cachedBitmapIndex = UltraToolbarsManager.CachedBitmapIndex.ChevronDownLarge
					Else
						cachedBitmapIndex = UltraToolbarsManager.CachedBitmapIndex.ChevronDownSmall
					End If
				Else
					If Me.useLargeImagesOnToolbar Then
						cachedBitmapIndex = UltraToolbarsManager.CachedBitmapIndex.ChevronRightLarge
					Else
						cachedBitmapIndex = UltraToolbarsManager.CachedBitmapIndex.ChevronRightSmall
					End If
				End If
			Else
				If Me.UseLargeImagesOnMenu Then
					cachedBitmapIndex = UltraToolbarsManager.CachedBitmapIndex.ChevronDownLarge
				Else
					cachedBitmapIndex = UltraToolbarsManager.CachedBitmapIndex.ChevronDownSmall
				End If
			End If

			Return Me.GetCachedBitmap(cachedBitmapIndex)
		End Function
		#End Region ' GetChevronBitmap

		#Region "GetControlContainerTool"
		''' <summary>
		''' Returns Nothing for Nothing. The first match wins: the tool's own Control, then, when
		''' the contained control is not shared, each tool instance.
		''' </summary>
		Friend Function GetControlContainerTool(ByVal containedControl As Control) As ToolBase
			If containedControl Is Nothing Then
				Return Nothing
			End If

			Dim tool As ToolBase
			For Each tool In Me.Tools

				If tool.IsControlContainer Then

					' Check the Control property of the base tool as well before checking the ToolInstances.
					'
					If tool.Control Is containedControl Then
						Return tool
					End If

					If Not tool.IsContainedControlShared Then
						Dim childTool As ToolBase
						For Each childTool In tool.SharedProps.ToolInstances
							If (childTool.Control Is containedControl) Then
								Return childTool
							End If
						Next childTool
					End If
				End If
			Next tool

			Return Nothing
		End Function
		#End Region ' GetControlContainerTool

		#Region "GetControlFromName"
		Friend Function GetControlFromName(ByVal name As String) As Control
			Dim formContainer As Control = Me.FindContainer()

			If formContainer Is Nothing Then
				Return Nothing
			End If

			Try
				Dim perm As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.SafeTopLevelWindows)
				perm.Assert()

				' Searched under an asserted UIPermission. Any exception gives Nothing.
				Return Me.GetControlFromNameHelper(name, formContainer)
			Catch
				' We don't care what types of exception are raised.
			End Try

			Return Nothing
		End Function

		''' <summary>
		''' Depth-first and pre-order: the parent is checked before its children, and the first
		''' match is returned.
		''' </summary>
		Private Function GetControlFromNameHelper(ByVal name As String, ByVal parentControl As Control) As Control
			If parentControl.Name = name Then
				Return parentControl
			End If

			Dim innerControl As Control

			Dim ctrl As Control
			For Each ctrl In parentControl.Controls

				innerControl = GetControlFromNameHelper(name, ctrl)

				If Not innerControl Is Nothing Then
					Return innerControl
				End If
			Next ctrl

			Return Nothing
		End Function
		#End Region 'GetControlFromName

		#Region "GetDockAreas"
		Friend Function GetDockAreas() As UltraToolbarsDockArea()
			' Returns the array itself, so writes by callers change the manager's dock area slots.
			Return Me.dockAreas
		End Function
		#End Region ' GetDockAreas

		#Region "GetTaskPaneNavigationBitmap"
		Friend Function GetTaskPaneNavigationBitmap(ByVal toolType As TaskPaneNavigationToolType) As Image
			Select Case toolType
				Case TaskPaneNavigationToolType.Home
					' The 2003 images are used whenever MSColors is set. Unknown tool types give
					' Nothing.
					Return Me.GetCachedBitmap(If(Me.MSColors IsNot Nothing, _
													UltraToolbarsManager.CachedBitmapIndex.TaskPaneNavigationHome2003, _
													UltraToolbarsManager.CachedBitmapIndex.TaskPaneNavigationHome _
													))

				Case TaskPaneNavigationToolType.Back
					Return Me.GetCachedBitmap(If(Me.MSColors IsNot Nothing, _
													UltraToolbarsManager.CachedBitmapIndex.TaskPaneNavigationBack2003, _
													UltraToolbarsManager.CachedBitmapIndex.TaskPaneNavigationBack _
													))

				Case TaskPaneNavigationToolType.Forward
					Return Me.GetCachedBitmap(If(Me.MSColors IsNot Nothing, _
													UltraToolbarsManager.CachedBitmapIndex.TaskPaneNavigationForward2003, _
													UltraToolbarsManager.CachedBitmapIndex.TaskPaneNavigationForward _
													))

				Case Else
					Return Nothing
			End Select
		End Function

		#End Region ' GetTaskPaneNavigationBitmap

		#End Region ' Internal Methods

		#End Region ' Methods

	End Class ' UltraToolbarsManager
End Namespace
