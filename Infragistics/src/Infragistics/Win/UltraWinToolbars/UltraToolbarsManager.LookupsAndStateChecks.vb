#Region "Imports"

Imports Infragistics.Win.Design
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win.UltraWinToolbars.Design

Imports System
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports System.Security.Permissions
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Drawing2D
Imports System.Security

#End Region

Namespace Infragistics.Win.UltraWinToolbars

    Partial Public Class UltraToolbarsManager
        Inherits UltraComponentControlManagerBase

        Friend Function GetValidDockArea(ByVal dockedPosition As DockedPosition) As UltraToolbarsDockArea
            For Each dockArea As UltraToolbarsDockArea In Me.GetDockAreas()
                If dockArea IsNot Nothing AndAlso dockArea.DockedPosition = dockedPosition Then Return dockArea
            Next
            Return Nothing
        End Function

        Friend Function GetDockAreaControlElement() As ControlUIElementBase
            ' dockAreas has four slots. The first non-Nothing one is used, and Nothing is returned
            ' when all are empty.
            For i As Integer = 0 To 3

                If Not Me.dockAreas(i) Is Nothing Then
                    Return Me.dockAreas(i).ControlElement
                End If

            Next i
            Return Nothing
        End Function

        Friend Function GetNextRandomNumber(ByVal min As Integer, ByVal max As Integer) As Integer
            ' Random.Next excludes max and throws ArgumentOutOfRangeException when min is greater
            ' than max.
            Return randomNumber.Next(min, max)
        End Function

        Friend Function GetToolbarDockArea(ByVal toolbar As UltraToolbar) As UltraToolbarsDockArea
            ' Toolbars inside a task pane toolbar are located through the task pane toolbar that
            ' owns them.
            If Not toolbar.OwningTaskPaneToolbar Is Nothing Then
                toolbar = toolbar.OwningTaskPaneToolbar
            End If

            If toolbar.DockedPosition = DockedPosition.Floating Then
                Dim window As FloatingToolbarWindowBase = Me.GetFloatingWindow(toolbar)
                If window Is Nothing Then Return Nothing
                Return window.DockArea
            End If

            ' DockedPosition is used directly as the slot index in dockAreas.
            Return Me.dockAreas(toolbar.DockedPosition)
        End Function

        ''' <summary>
        ''' Returns the image size that should be used for the tool.
        ''' </summary>
        Friend Function GetToolImageSize(ByVal tool As ToolBase) As Size
            If tool Is Nothing Then Return Size.Empty

            If tool.OwnerIsMenuInternal Then
                Return ImageSizeMenuResolved
            Else
                Return ImageSizeToolbarResolved
            End If
        End Function

        ''' <summary>
        ''' Returns the ColorMap for the specified image. If the image is an Image object, then
        ''' the ImageTransparentColor is used. If it's an ImageList then its TransparentColor is 
        ''' used. If the image is null or its TransparentColor is Color.Transparent then null will
        ''' be returned
        ''' </summary>
        Friend Function GetTransparentColorMap(ByVal image As Object, ByVal toolbar As Boolean) As ColorMap
            Return Me.GetTransparentColorMap(image, toolbar, DefaultableBoolean.Default)
        End Function

        ''' <summary>
        ''' ImageTransparentColor is the default. An image list overrides it only when the image is
        ''' not an Image and the list's TransparentColor is not Color.Transparent.
        ''' </summary>
        Friend Function GetTransparentColorMap(ByVal image As Object, ByVal toolbar As Boolean, _
                                               ByVal smallImageList As DefaultableBoolean) As ColorMap
            If image Is Nothing Then Return Nothing

            Dim source As Color = Me.ImageTransparentColor

            If Not TypeOf image Is Image Then
                Dim imageList As ImageList = Nothing

                Select Case smallImageList
                    Case DefaultableBoolean.True
                        ' With True the small list is preferred if it has images, otherwise the
                        ' large list is used, which may be Nothing. False does the reverse.
                        If Not imageListSmall Is Nothing AndAlso _
                            imageListSmall.Images.Count > 0 Then imageList = imageListSmall Else imageList = imageListLarge
                    Case DefaultableBoolean.False
                        If Not imageListLarge Is Nothing AndAlso _
                            imageListLarge.Images.Count > 0 Then imageList = imageListLarge Else imageList = imageListSmall
                    Case Else
                        If toolbar Then
                            imageList = Me.ImageListToolbarResolved
                        Else
                            imageList = Me.ImageListMenuResolved
                        End If
                End Select

                If Not imageList Is Nothing AndAlso _
                    Color.Transparent <> imageList.TransparentColor Then source = imageList.TransparentColor
            End If

            ' Color.Transparent means no remapping, and callers get Nothing instead of a map.
            If source = Color.Transparent Then Return Nothing
            Dim map As New ColorMap
            map.NewColor = Color.Transparent
            map.OldColor = source
            Return map
        End Function

        Friend Function GetTransparentColorMapTable(ByVal image As Object, ByVal toolbar As Boolean) As ColorMap()
            Return Me.GetTransparentColorMapTable(image, toolbar, DefaultableBoolean.Default)
        End Function

        Friend Function GetTransparentColorMapTable(ByVal image As Object, ByVal toolbar As Boolean, _
                                                    ByVal smallImageList As DefaultableBoolean) As ColorMap()
            Dim map As ColorMap = Me.GetTransparentColorMap(image, toolbar, smallImageList)
            ' Nothing is passed through as is, not turned into an empty array, so callers must
            ' check for Nothing.
            If map Is Nothing Then Return Nothing

            Dim maps(0) As ColorMap
            maps(0) = map

            Return maps
        End Function

        ''' <summary>
        ''' Checks run from the most specific focus to the least: editor, toolbar list menu, popup
        ''' menu item, then the capture toolbar's active tool.
        ''' </summary>
        Friend Function GetFocusedAccessibleObject() As AccessibleObject
            'The WM_GETOBJECT message requires that a child element that
            'has focus be returned when the accessible object for a form
            'itself is requested.  This function implements that functionality.

            ' if we are not active, bail...
            '
            If Not Me.IsFormActive Then
                Return Nothing
            End If

            ' If a tool is in edit mode, then return the child accessible
            ' object for the tool's editor
            '
            Dim tool As ToolBase = Me.ActiveTool
            If tool IsNot Nothing AndAlso _
                tool.Editor IsNot Nothing AndAlso _
                tool.Editor.IsInEditMode AndAlso _
                tool.AccessibilityObject.GetChildCount() > 0 Then

                Dim editorAccessibleObject As AccessibleObject = tool.AccessibilityObject.GetChild(0)

                If Not editorAccessibleObject Is Nothing Then

                    editorAccessibleObject = editorAccessibleObject.GetFocused()

                    If Not editorAccessibleObject Is Nothing Then
                        Return editorAccessibleObject
                    End If

                End If

            End If

            ' If the toolbarListMenuAgent is visible, then get the focused object
            ' from it.
            '
            If Not Me.ToolbarListMenuAgent Is Nothing AndAlso _
                Me._toolbarListMenuAgent.IsOpen Then

                Dim menuItem As MenuItemBase = Me.ToolbarListMenuAgent.ActiveMenuItem

                If Not menuItem Is Nothing Then

                    Return menuItem.AccessibilityObject

                End If

            End If

            ' If there is a current PopupControl, then see if it has
            ' a focused menu item...
            '
            Dim popup As PopupControlBase = Me.CurrentPopupControl
            If popup IsNot Nothing Then

                ' Ask the Popup's MenuAgent for the currently selected
                ' menu item, and return its AccessibleObject if non-null...
                '
                Dim menuAgent As MenuAgentBase = popup.MenuAgent

                If menuAgent IsNot Nothing Then

                    Dim menuItem As MenuItemBase = menuAgent.ActiveMenuItem

                    If Not menuItem Is Nothing Then
                        Return menuItem.AccessibilityObject
                    End If

                End If

            End If

            ' See if a ToolbarWithCapture has a focused object,
            ' returning null if not.
            '
            If Me.ToolbarWithCapture Is Nothing Then
                Return Nothing
            End If

            ' If we get to this point, the toolbarWithCapture will have at least one
            ' root tool which either has the focus itself (this is unusual), or one
            ' of its children will have focus...
            '
            tool = Me.ActiveTool

            If tool IsNot Nothing AndAlso tool.HasFocus Then

                Return tool.AccessibilityObject

            End If

            ' A capture toolbar without a focused active tool is unexpected. In release builds
            ' this falls through to Nothing.
            Debug.Assert(False, "No focused object!")
            Return Nothing
        End Function

        Friend Function GetFloatingWindow(ByVal toolbar As UltraToolbar) As FloatingToolbarWindowBase
            If Not Me._floatingWindows Is Nothing Then
                For Each window As FloatingToolbarWindowBase In Me.FloatingWindows
                    ' Windows are matched by reference. No window list, or no window for the
                    ' toolbar, gives Nothing.
                    If ReferenceEquals(window.Toolbar, toolbar) Then Return window
                Next
            End If

            Return Nothing
        End Function

        Friend Function GetFloatingWindowLocation(ByVal toolbar As UltraToolbar) As Point
            Dim location As Point = Point.Empty

            ' While a drag is in progress the window follows the mouse, offset by the grab point.
            ' For example, mouse (500,300) with drag offset (20,8) gives (480,292).
            If ReferenceEquals(Me._toolbarBeingDragged, toolbar) Then
                ' We are dragging the toolbar, so figure out its location
                '
                location = System.Windows.Forms.Control.MousePosition
                ' save off the mouse point, (used in MessageFilter handler), just for efficiency
                Me.toolbarCapturePoint = location
                ' toolbarCapturePoint keeps the unoffset mouse position as a side effect of this
                ' call.
                location.Offset(-Me.toolbarDragOffset.X, -Me.toolbarDragOffset.Y)
            Else
                ' Assure that the location hasn't changed since the first creation of
                ' the window... 
                '
                location = toolbar.FloatingLocation

                ' Point.Empty marks a toolbar that has never been given a floating location.
                If location = Point.Empty Then
                    Dim container As ContainerControl = Me.FindContainer()

                    ' With no usable container, the location stays Point.Empty.
                    If Not container Is Nothing AndAlso Not container.IsDisposed AndAlso Not container.Disposing Then

                        Dim nearLocation As Point = container.PointToScreen(container.Location)
                        ' New windows start a third of the way into the container's width and
                        ' height.
                        nearLocation.X += container.Size.Width \ 3
                        nearLocation.Y += container.Size.Height \ 3

                        Dim count As Integer = Me.FloatingWindows.Count
                        ' Each existing floating window shifts the start by one caption height
                        ' plus 2 on both axes. With a caption height of 18 and two windows, that
                        ' adds 40 to X and to Y.
                        nearLocation.X += count * (Me.FloatingToolbarCaptionHeight + 2)
                        nearLocation.Y += count * (Me.FloatingToolbarCaptionHeight + 2)

                        location = nearLocation

                    End If
                End If
            End If
            Return location
        End Function


        Friend Function GetSelectedAccessibleObject() As AccessibleObject
            'The WM_GETOBJECT message requires that a child element that
            'has selection be returned when the accessible object for a form
            'itself is requested, i.e. a selected cell or combo box item.
            'This function implements that functionality.

            ' if we are not active, bail...
            '
            If Not Me.IsFormActive Then
                Return Nothing
            End If

            ' If a tool is in edit mode, then from with in check if there is 
            ' an item selected.
            '
            Dim tool As ToolBase = Me.ActiveTool
            ' Only an editor in edit mode can supply a selected child. Every other state returns
            ' Nothing.
            If Not tool Is Nothing AndAlso _
                Not tool.Editor Is Nothing AndAlso _
                tool.Editor.IsInEditMode AndAlso _
                tool.AccessibilityObject.GetChildCount() > 0 Then

                Dim childObject As AccessibleObject = tool.AccessibilityObject.GetChild(0)

                If Not childObject Is Nothing Then
                    childObject = childObject.GetSelected()

                    If Not childObject Is Nothing Then
                        Return childObject
                    End If
                End If
            End If

            Return Nothing
        End Function

        Friend Function GetQuickCustomize2003Bitmap(ByVal toolbar As UltraToolbar) As Image
            ' Every branch overwrites this value, choosing among vertical or horizontal and large
            ' or small.
            Dim index As CachedBitmapIndex = CachedBitmapIndex.QuickCustomizeHorzSmall2003
            If toolbar.IsVertical Then
                If Me.useLargeImagesOnToolbar Then
                    index = CachedBitmapIndex.QuickCustomizeVertLarge2003
                Else
                    index = CachedBitmapIndex.QuickCustomizeVertSmall2003
                End If
            Else
                If Me.useLargeImagesOnToolbar Then
                    index = CachedBitmapIndex.QuickCustomizeHorzLarge2003
                Else
                    index = CachedBitmapIndex.QuickCustomizeHorzSmall2003
                End If
            End If
            Return Me.GetCachedBitmap(index)
        End Function

        Friend Function GetQuickCustomizeBumped2003Bitmap(ByVal toolbar As UltraToolbar) As Image
            Dim index As CachedBitmapIndex = CachedBitmapIndex.QuickCustomizeHorzBumpedSmall2003
            If toolbar.IsVertical Then
                If Me.useLargeImagesOnToolbar Then
                    index = CachedBitmapIndex.QuickCustomizeVertBumpedLarge2003
                Else
                    index = CachedBitmapIndex.QuickCustomizeVertBumpedSmall2003
                End If
            Else
                If Me.useLargeImagesOnToolbar Then
                    index = CachedBitmapIndex.QuickCustomizeHorzBumpedLarge2003
                Else
                    index = CachedBitmapIndex.QuickCustomizeHorzBumpedSmall2003
                End If
            End If
            Return Me.GetCachedBitmap(index)
        End Function

        Friend Function GetRootTool(ByVal tool As ToolBase) As ToolBase
            ' MDI merge tools resolve through MergedTools by lowercase key and underlying type,
            ' not through Tools.
            If tool.IsMdiMergeTool Then
                Return Me.MergedTools(CType(tool, IKeyedSubObjectEx).KeyLowercaseInterned, tool.UnderlyingToolTypeID)
            End If

            ' The lookup is by key, so any instance with the same key maps to the same root tool.
            ' An unknown key gives Nothing.
            Dim index As Integer = Me.Tools.IndexOf(tool.Key)
            If index >= 0 Then Return Me.Tools(index)
            Return Nothing
        End Function

		Friend Function GetToolbarPagerControl(ByVal toolbar As UltraToolbar) As Pager.UltraPagerContentControl
			' TryCast gives Nothing for an entry that is not a pager content control.
			If Me.toolbarPagerControlsList Is Nothing Then
				Return Nothing
			Else
				Return TryCast(Me.toolbarPagerControlsList.Item(toolbar), Infragistics.Win.Pager.UltraPagerContentControl)
			End If
		End Function

        ''' <summary>
        ''' context may be a tool, a toolbar or a PopupMenuTool. The search order is the open quick
        ''' customize popup, then the owning toolbar's own area, then every dock area and floating
        ''' window, then the popups. Nothing is returned when no area has the element.
        ''' </summary>
        Friend Function GetUIElement(ByVal type As System.Type, ByVal context As Object) As UIElement
            Dim element As UIElement = Nothing
            Dim tool As ToolBase = TryCast(context, ToolBase)
            Dim rootToolbar As UltraToolbar = TryCast(context, UltraToolbar)
            Dim popupMenuTool As PopupMenuTool = TryCast(context, PopupMenuTool)

            If tool IsNot Nothing Then

                ' We should check to see if this manager is an MdiChild manager. If it is then
                ' we want to get the ui element from the parent manager because the tools only
                ' appear in the non-mdi-child manager.
                '
                If Not Me.mdiParentManager Is Nothing AndAlso Me.IsMdiMerged AndAlso Not tool.AttachedParentTool Is Nothing Then
                    ' MDI child tools are only shown by the parent manager, so the lookup goes
                    ' through the parent's attached tool.
                    Return Me.mdiParentManager.GetUIElement(type, tool.AttachedParentTool)
                End If

                rootToolbar = tool.OwningToolbarInternal
                popupMenuTool = tool.OwningMenuInternal
            End If

            If rootToolbar IsNot Nothing Then

                ' Search the quick customize toolbars
                If (rootToolbar.RootToolbars IsNot Nothing) Then
                    Dim quickCustomizeTool As QuickCustomizeTool = Nothing
                    Dim index As Integer

                    For index = 0 To rootToolbar.RootToolbars.Length - 1
                        ' Only the first open quick customize tool among the root toolbars is
                        ' searched.
                        If rootToolbar.RootToolbars(index).QuickCustomizeTool.IsOpen Then
                            quickCustomizeTool = rootToolbar.RootToolbars(index).QuickCustomizeTool
                            Exit For
                        End If
                    Next

					If Not quickCustomizeTool Is Nothing Then
						Dim bumpedToolsDockArea As UltraToolbarsDockArea = CType(quickCustomizeTool.MenuAgent, QuickCustomizeAgent).BumpedToolsDockArea
						If Not bumpedToolsDockArea Is Nothing Then
							element = bumpedToolsDockArea.ControlElement.GetDescendant(type, context)
							If Not element Is Nothing Then Return element
						End If

						Dim quickCustomizePopupControl As QuickCustomizePopupControl = TryCast(quickCustomizeTool.MenuAgent.PopupControl, QuickCustomizePopupControl)
						If Not quickCustomizePopupControl Is Nothing Then
							Dim quickCustomizeUIElement As QuickCustomizePopupControlUIElement = quickCustomizePopupControl.UIElement
							If Not quickCustomizeUIElement Is Nothing Then
								element = quickCustomizeUIElement.GetDescendant(type, context)
								If Not element Is Nothing Then Return element
							End If
						End If
					End If
                End If

                If rootToolbar.DockedPosition = DockedPosition.Floating Then
                    Dim window As FloatingToolbarWindowBase = Me.GetFloatingWindow(rootToolbar)
                    If Not window Is Nothing Then
                        element = window.DockArea.ControlElement.GetDescendant(type, context)
                        If Not element Is Nothing Then Return element

                        element = window.UIElement.GetDescendant(type, context)
                        If Not element Is Nothing Then Return element
                    End If
                Else
                    ' dockAreas is indexed by the DockedPosition value, which is safe only because
                    ' Floating was handled above.
                    If Not Me.dockAreas(rootToolbar.DockedPosition) Is Nothing Then
                        element = Me.dockAreas(rootToolbar.DockedPosition).ControlElement.GetDescendant(type, context)
                        If Not element Is Nothing Then Return element
                    End If
                End If
            End If

            ' Tools owned by a popup menu skip the docked and floating areas and are looked for
            ' among the popups only.
            If popupMenuTool Is Nothing Then
                Dim i As Integer
                For i = 0 To 3
                    If Not Me.dockAreas(i) Is Nothing Then
                        element = Me.dockAreas(i).ControlElement.GetDescendant(type, context)
                        If Not element Is Nothing Then Return element
                    End If
                Next i

                Dim window As FloatingToolbarWindowBase
                For Each window In Me.FloatingWindows

                    element = window.DockArea.ControlElement.GetDescendant(type, context)
                    If Not element Is Nothing Then Return element
                Next window
            End If

            Dim popup As PopupControlBase
            For Each popup In Me.PopupControls
                If Not popup Is Nothing Then
                    element = popup.ControlElement.GetDescendant(type, context)
                    If Not element Is Nothing Then Return element

                    'Support for toolbars that use popups
                    'which embed toolbar dock areas
                    '(like the task pane toolbar)
                    If popup.Controls.Count > 0 AndAlso TypeOf popup.Controls(0) Is UltraToolbarsDockArea Then

                        ' Popups such as the task pane's host a dock area as their first control,
                        ' and that area's elements are searched as well.
                        Dim dockArea As UltraToolbarsDockArea = TryCast(popup.Controls(0), UltraToolbarsDockArea)

                        If dockArea IsNot Nothing Then
                            element = dockArea.ControlElement.GetDescendant(type, context)
                            If Not element Is Nothing Then Return element
                        End If
                    End If
                End If
            Next popup

            ' if we get to here we just punt...
            '
            Return element
        End Function

        ''' <summary>
        ''' In immediate display mode the tooltip is only hidden and kept for reuse. Otherwise it is
        ''' disposed.
        ''' </summary>
        Friend Sub HideToolTip()
            Me.HideToolTip(Not Me.ImmediateToolTipDisplayMode)
        End Sub

        Private Sub HideToolTip(ByVal dispose As Boolean)
            ' With no tooltip, both hiding and disposing do nothing.
            If Me.toolTip Is Nothing Then Return

            Dim tt As ToolTip = Me.toolTip
            If Not dispose Then
                tt.Hide()
            Else
                'We cannot dispose the tooltip while there is an outstanding
                'posted wmshowtooltip message so we need to remove the outstanding
                'posted messages before we dispose it.
                '
                Me._toolTip = Nothing
                ' The field is cleared before Hide, so any call made meanwhile sees no tooltip
                ' instead of one that is about to be disposed.
                tt.Hide()

                'If the container is gone don't call BeginInvoke
                '
                If Me.DockWithinContainer Is Nothing OrElse Me.DockWithinContainer.Disposing OrElse Not Me.DockWithinContainer.IsHandleCreated Then
                    ' Control.BeginInvoke needs a created handle. Without a usable container, the
                    ' tooltip is disposed right away.
                    DisposeToolTipHelper(tt)
                Else
                    ' Queuing the disposal puts it behind tooltip messages already posted to the
                    ' container's thread.
                    Me.DockWithinContainer.BeginInvoke(New DisposeToolTipDelegate(AddressOf DisposeToolTipHelper), New Object() {tt})
                End If
            End If
        End Sub

        Friend Sub ImportMainMenu()
            Dim importer As New ImportMainMenuDialog(Me)

            importer.ShowDialog(Me.FindContainer())
            importer.Dispose()
        End Sub

        Friend Sub ImportToolbarControls()
            Dim importer As New ImportToolbarControlsDialog(Me)

            importer.ShowDialog(Me.FindContainer())
            importer.Dispose()
        End Sub

        Friend Function InternalGetService(ByVal service As Type) As Object
            Return Me.GetService(service)
        End Function

        Friend Sub InternalSetActiveTool(ByVal tool As ToolBase, ByVal setOn As Boolean, ByVal clearToolBeingEdited As Boolean)
            Me.InternalSetActiveTool(tool, setOn, clearToolBeingEdited, False)
        End Sub

        ''' <summary>
        ''' The guards run in a fixed order: disabled tool, clearing the edited tool, design mode,
        ''' edit mode, open toolbar list, toolbar drag, tearaway unhide, quick customize, capture.
        ''' The events only fire after every guard has passed. A call with setOn False skips the
        ''' activation guards and always deactivates the current tool.
        ''' </summary>
        Friend Sub InternalSetActiveTool(ByVal tool As ToolBase, ByVal setOn As Boolean, ByVal clearToolBeingEdited As Boolean, ByVal clearToolbarWithCaptureIfNecessary As Boolean)
            ' if we are going to be activating the tool and the tool is
            ' disabled don't activate it
            If setOn AndAlso Not tool Is Nothing AndAlso Not tool.EnabledResolved Then
                Return
            End If

            ' if the clearToolbeingEdited param was passed in as 
            ' true, clear the toolBeingEdited member
            If clearToolBeingEdited AndAlso Not Me.toolBeingEdited Is Nothing Then
                ' The edited tool is cleared before the design mode check, so this clearing also
                ' happens in design mode.
                Me._toolBeingEdited = Nothing
            End If

            ' if we are in design mode, don't do anything
            If MyBase.DesignMode AndAlso Not Me.Customizing Then Return

            ' If a tool is in edit mode, then we don't want to allow that tool to go
            ' inactive. This prevents the popup gallery like tools from losing focus
            ' as the editor control gets focus when you click on a combo box gallery
            ' item or a color combo box item in a color picker etc...
            '
            If Not Me.toolBeingEdited Is Nothing AndAlso Me.toolBeingEdited IsNot tool Then

                ' Only a deactivation request should get here while another tool is being edited.
                ' In release builds an activation request is also blocked.
                Debug.Assert(Not setOn)

                ' we don't allow toolbars to go inactive if a tool is in edit mode
                Return

            End If

            If setOn AndAlso Me.ToolbarListMenuAgent.IsOpen Then
                ' while the toolbar list is open, the tool that was active
                ' should not lose its focus 
                Return
            End If

            If setOn AndAlso Not Me.ToolbarBeingDragged Is Nothing Then
                ' If the toolbar gets focus in ToolbarAccessibleObject's OnGotFocus then that
                ' makes the toolbar active and if the toolbar is being dragged then we want to 
                ' ignore that because in certain cirumstances the user will start dragging 
                ' toolbar by mouse down moving the mouse and before the move begins she might 
                ' hover the mouse over a button, by moving the mouse, on the toolbar and 
                ' toolbar gets focus and then OnGotFocus makes the toolbar active and that pops 
                ' it out if the customize dialog is open. Since we shouldn't surface the customize
                ' dialog while the user is dragging the toolbar, we return here.
                ' 
                Return
            End If

            If setOn AndAlso Me.isUnhidingTearawayDropdown Then
                Return
            End If

            ' When an item on the QuickCustomize toolbar list gets activated we close
            ' the QuickCustomize popup (if it's open) so its window does not obscure
            ' the active item.
            '
            If Not tool Is Nothing Then
                If setOn AndAlso tool.OwnerIsToolbarInternal AndAlso _
                    Not tool.OwningToolbarInternal.MainRootToolbar Is Nothing AndAlso _
                    tool.OwningToolbarInternal.MainRootToolbar.QuickCustomizeTool.IsOpen Then

                    Dim menuItem As MenuItemBase = _
                        tool.OwningToolbarInternal.MainRootToolbar. _
                        QuickCustomizeTool.MenuAgent.GetMenuItemFromTool(tool)

                    ' This closes the open submenus of the quick customize popup up to the item
                    ' for this tool, so the item stays visible.
                    tool.OwningToolbarInternal.MainRootToolbar.QuickCustomizeTool.MenuAgent.CloseOpenSubmenuTools(menuItem, True)

                End If
            End If

            ' If the tool belongs to a toolbar without a tearaway owner and root toolbars
            ' and it's not the toolbar with the capture, either reset the toolbar with
            ' the capture or leave the active tool alone.
            ' 
            If Not Me.ToolbarWithCapture Is Nothing Then
                If setOn Then
                    ' tool is dereferenced without a check here, so activating with a capture
                    ' toolbar present requires a non-Nothing tool.
                    Dim ultimateOwner As Object = tool.UltimateOwner
                    If ultimateOwner Is Nothing OrElse Not TypeOf ultimateOwner Is UltraToolbar _
                        OrElse (Nothing Is CType(ultimateOwner, UltraToolbar).TearawayToolOwner _
                        AndAlso Nothing Is CType(ultimateOwner, UltraToolbar).RootToolbars) Then
                        ' Activation is blocked, or the capture is released, only when the tool
                        ' does not belong to the toolbar holding the capture.
                        If ultimateOwner Is Nothing OrElse Not ultimateOwner.Equals(Me.ToolbarWithCapture) Then
                            If clearToolbarWithCaptureIfNecessary Then
                                ' Call the set method on the property so it saves off the toolbarWithCapture so
                                ' it can restore it once the cutsomize dialog is closed.
                                '
                                Me.ToolbarWithCapture = Nothing
                            Else
                                ' Otherwise return as otherwise exiting the customize mode will go out of edit
                                ' mode but the popup toolbar with the split tools still shows ... the user has 
                                ' to click the close but on the toolbar then to dismiss it.
                                '
                                Return
                            End If
                        End If
                    End If
                End If
            End If

            ' if we are activating the tool, make sure the tool raises the
            ' BeforeToolActive event before becoming active
            '
            If setOn Then
                ' Re-activating the current tool is a no-op and fires no events. Any guard side
                ' effects above have already happened.
                If ReferenceEquals(Me._activeTool, tool) Then
                    Return
                End If

                ' Special tools never raise BeforeToolActivate, so they cannot be cancelled.
                If Not tool Is Nothing AndAlso Not tool.IsSpecialTool Then
                    Dim e As New CancelableToolEventArgs(tool)
                    Me.FireEvent(ToolbarEventIds.BeforeToolActivate, e)

                    ' if the event was cancelled, don't continue
                    '
                    If e.Cancel Then Return
                End If
            End If

            ' Deactivation happens only after the Before event was not cancelled. A cancelled
            ' activation therefore leaves the previous tool active.
            If Not Me._activeTool Is Nothing Then

                ' Don't fire AfterToolDeactivate for internally created special tools such as
                ' the TaskPaneScrollLeft and TaskPaneScrollRight tool.
                ' 
                Dim deactivatedTool As ToolBase = Me._activeTool

                ' deactivate the current tool
                '
                Me._activeTool.OnDeactivate()

                ' deactivatedTool was captured before OnDeactivate, so the After event reports
                ' this tool even if OnDeactivate changes _activeTool.
                If Not deactivatedTool.IsSpecialTool Then
                    Me.FireEvent(ToolbarEventIds.AfterToolDeactivate, New ToolEventArgs(deactivatedTool))
                End If
            End If

            If setOn Then
                ' Cancel pending dropdown when the active tool gets set. This is to 
                ' assure the autoCloseUp functionality works correctly when 
                ' ToolClick event is setting the active tool.
                '
                If Not tool Is Nothing AndAlso tool.OwnerIsToolbarInternal Then
                    Me.DropdownCloseupManager.CancelPendingDropdownRequest()
                End If

                ' Set active tool before firing events.
                Me._activeTool = tool

                ' fire the after event
                '
                If Not tool Is Nothing AndAlso Not tool.IsSpecialTool Then Me.FireEvent(ToolbarEventIds.AfterToolActivate, New ToolEventArgs(tool))
            Else
                Me._activeTool = Nothing
            End If

            ' Elements are refreshed for the tool argument on both activation and deactivation.
            ' Menu tools repaint their own children, and toolbar tools repaint their owner.
            If Not tool Is Nothing Then
                tool.AttachToUnderlyingTool()

                If tool.OwnerIsMenuInternal Then
                    Dim element As UIElement = tool.UIElement
                    If Not element Is Nothing Then
                        element.DirtyChildElements()
                    End If
                Else
                    If tool.OwnerIsToolbarInternal Then
                        tool.DirtyOwnerElements()
                    End If
                End If
            End If

            ' The status bar and the accessibility focus are updated last, after _activeTool holds
            ' its final value.
            Me.RefreshStatusBar()

            Me.NotifyAccessibilityFocusChange()
        End Sub

        Friend Sub InternalSetMdiParentManager(ByVal mdiParentManager As UltraToolbarsManager)
            Me._mdiParentManager = mdiParentManager

            If Not mdiParentManager Is Nothing Then
                ' This flag is never reset to False here, even when the manager is detached later.
                Me.hasBeenMergedAtLeastOnce = True
            Else
                ' The manager is detached from its mdi parent, so detach all the
                ' tools that we know of.
                '
                For Each tool As ToolBase In Me.Tools
                    ' Both the root tools and every instance sharing their properties are
                    ' detached.
                    tool.InternalDetach()

                    For Each instance As ToolBase In tool.SharedProps.ToolInstances
                        instance.InternalDetach()
                    Next instance

                Next tool
            End If
        End Sub

        Friend Sub InternalSetToolBeingEdited(ByVal tool As ToolBase)
            Me._toolBeingEdited = tool
        End Sub

        ''' <summary>
        ''' Returns the tool instance that now hosts the root tool's shared control, or Nothing once
        ''' the control has gone back to the root tool. The tool must share its SharedProps with
        ''' rootTool, otherwise Nothing is returned and nothing is reparented.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend Function InternalSetToolWithControlHelper(ByVal tool As ToolBase, ByVal rootTool As ToolBase, ByVal dockArea As UltraToolbarsDockArea) As ToolBase
            If rootTool Is Nothing OrElse rootTool.Control Is Nothing OrElse Not rootTool.IsControlContainer Then Return Nothing

            If Not tool Is Nothing AndAlso Not tool.SharedProps Is rootTool.SharedProps Then Return Nothing

            Dim ridden As ToolBase = rootTool.ToolWithContainedControl
            Dim currentlyRiddenTool As ToolBase = tool

            If Not currentlyRiddenTool Is Nothing Then
                If TypeOf currentlyRiddenTool Is TaskPaneTool OrElse TypeOf currentlyRiddenTool.UnderlyingTool Is TaskPaneTool Then
					Dim rootTaskPaneToolbar As UltraTaskPaneToolbar = TryCast(currentlyRiddenTool.OwningToolbar, UltraTaskPaneToolbar)
					If rootTaskPaneToolbar IsNot Nothing _
						AndAlso rootTaskPaneToolbar.SelectedTaskPaneTool IsNot Nothing _
					   AndAlso currentlyRiddenTool.IsSameLogicalTool(rootTaskPaneToolbar.SelectedTaskPaneTool) Then
						' Only the selected task pane hosts the control. The pager is moved into
						' the dock area first, then the control is moved into its content control.
						rootTaskPaneToolbar.ReparentPagerControl(dockArea, True)
						Me.ReparentControl(currentlyRiddenTool.Control, rootTaskPaneToolbar.PagerContentControl, rootTool)
					Else
						currentlyRiddenTool = Nothing
					End If
                Else
                    Dim relatedUIElement As UIElement = currentlyRiddenTool.UIElement
                    If relatedUIElement Is Nothing Then
                        ' A tool with no UI element cannot host the control, so it falls through
                        ' to the reparent back to the root tool.
                        dockArea = Nothing
                    Else
                        If Not dockArea Is Nothing Then
                            ' If the dock area was passed in, then only reparent the control
                            ' if the tool's element belongs to the supplied dock area.
                            '
                            If relatedUIElement.Control IsNot dockArea Then
                                ' The element belongs to another dock area, so the control stays
                                ' where it is and the previous host tool is returned.
                                Return ridden
                            End If
                        Else
                            dockArea = TryCast(relatedUIElement.Control, UltraToolbarsDockArea)
                        End If
                    End If

                    If dockArea Is Nothing Then
                        currentlyRiddenTool = Nothing
                    Else
                        Me.ReparentControl(currentlyRiddenTool.Control, dockArea, rootTool)

                        ' If the tool shows a popup control container, then position
                        ' the control so its Left and Top are offset by the menu border.
                        '
                        If Not currentlyRiddenTool Is Nothing AndAlso TypeOf currentlyRiddenTool.PopupTool Is PopupControlContainerToolBase AndAlso Not currentlyRiddenTool.Control Is Nothing Then
                            ' The control sits inside the popup border. For example, a border
                            ' thickness of 2 places it at (2,2).
                            currentlyRiddenTool.Control.Location = New Point(Me.Metrics.MenuBorderThickness, Me.Metrics.MenuBorderThickness)

                            ' Set the location off the screen on ControlContainerTools that are 
                            ' showing on vertically docked toolbars.
                            '
                        ElseIf TypeOf currentlyRiddenTool Is ControlContainerTool AndAlso currentlyRiddenTool.IsVertical Then
                            ' On vertical toolbars the control stays parented but is moved far out
                            ' of view.
                            currentlyRiddenTool.Control.Location = New Point(-10000, -10000)
                        End If
                    End If
                End If
            End If

            ' If no tool hosts the control then reparent the control back to the root tool.
            ' 
            If currentlyRiddenTool Is Nothing Then
                ' This runs for every path that did not end with a host tool, including a
                ' non-selected task pane.
                Me.ReparentControl(rootTool.Control, Nothing, rootTool)
            End If

            Return currentlyRiddenTool
        End Function

        Friend Function IsCustomizeOptionEnabled(ByVal [option] As RuntimeCustomizationOptions) As Boolean
            If Me.IsDesignMode Then Return True

            ' Every bit of option must be set. An option of zero therefore always returns True.
            ' Design mode enables every option.
            Return (Me.runtimeCustomizationOptions And [option]) = [option]
        End Function

        Friend ReadOnly Property IsDesignMode() As Boolean
            Get
                Return MyBase.DesignMode
            End Get
        End Property

        ''' <summary>
        ''' Each test below is a separate way the toolbars' form counts as active. Any exception
        ''' gives False rather than reaching the caller.
        ''' </summary>
        Friend ReadOnly Property IsFormActive() As Boolean
            Get
                Try
                    ' to avoid a security exception in internet applications
                    ' assert SafeTopLevelWindows rights so we can call Form.ActiveForm
                    Dim permission As New UIPermission(UIPermissionWindow.SafeTopLevelWindows)
                    permission.Assert()

                    ' get the active form
                    Dim activeForm As Form = Form.ActiveForm

                    If Not activeForm Is Nothing Then
                        Dim containingForm As Form = Me.FindForm()

                        ' compare the active form to the form containing
                        ' the toolbars
                        If activeForm Is containingForm Then
                            ' The simplest case is that the form hosting the toolbars is itself
                            ' the active form.
                            Return True
                        ElseIf Not containingForm Is Nothing AndAlso containingForm.MdiParent Is activeForm AndAlso activeForm.ActiveMdiChild Is containingForm Then
                            ' The hosting form is an MDI child, and it is the active child of the
                            ' MDI parent that is currently active.
                            Return True
                        End If

                        ' Check for floating windows here since they may have
                        ' a form as a parent.
                        If Me._floatingWindows IsNot Nothing Then

                            ' A floating toolbar window can be the active form even when the
                            ' hosting form is not.
                            For Each window As FloatingToolbarWindowBase In Me._floatingWindows

                                If window Is activeForm Then
                                    Return True
                                End If
                            Next
                        End If

                        ' if the active form is modal then it can not go
                        ' inactive therefore we only check to see if it
                        ' is the owner of the form with the toolbars
                        ' if the active form is not modal
                        '
                        Dim owner As Form

                        ' A modal active form is never treated as owned by the hosting form, so
                        ' its owner chain is not walked. A non-modal form owned, directly or
                        ' through several owners, by the hosting form counts as active.
                        If Not activeForm.Modal Then
                            owner = activeForm.Owner
                            While Not owner Is Nothing
                                If owner Is containingForm Then
                                    Return True
                                End If

                                owner = owner.Owner
                            End While
                        End If

                        ' When the active form is an MDI container, only the active MDI child
                        ' matters. This branch always returns, so the ParentForm walk below is
                        ' skipped.
                        If activeForm.IsMdiContainer Then
                            Dim mdiChild As Form = activeForm.ActiveMdiChild

                            While Not containingForm Is Nothing

                                If containingForm.ParentForm Is mdiChild Then
                                    Return True
                                End If

                                containingForm = containingForm.ParentForm

                            End While

                            ' The hosting form is not inside the active MDI child, so the form is
                            ' treated as inactive even if it sits inside the container.
                            Return False
                        End If

                        ' This covers a form embedded as a control in the active form, at any
                        ' depth of ParentForm.
                        While Not containingForm Is Nothing

                            If containingForm.ParentForm Is activeForm Then
                                Return True
                            End If

                            containingForm = containingForm.ParentForm

                        End While


                    End If
                Catch
                End Try

                ' A refused permission assert or any other exception in the Try block ends here as
                ' False.
                Return False
            End Get
        End Property


        ''' <summary>
        ''' Returns True only when the given form, or a control chain leading from it, reaches the
        ''' active form. A Nothing form or Nothing active form gives False.
        ''' </summary>
        Private Function IsFormActiveHelper(ByVal form As Form) As Boolean
            Try
                ' to avoid a security exception in internet applications
                ' assert SafeTopLevelWindows rights so we can call Form.ActiveForm
                Dim permission As New UIPermission(UIPermissionWindow.SafeTopLevelWindows)
                permission.Assert()

                ' get the active form
                Dim activeForm As Form = Form.ActiveForm
                If activeForm Is Nothing Then Return False
                If form Is Nothing Then Return False

                If form Is activeForm Then Return True
                ' A form under a different top level window can never be active here, so the
                ' parent walk is skipped.
                If form.TopLevelControl IsNot activeForm Then Return False

                Dim activeMdiChild As Form = If(activeForm.IsMdiContainer, activeForm.ActiveMdiChild, Nothing)
                Dim lin As Control = form
                While lin IsNot Nothing

                    If lin Is activeMdiChild Then
                        Return True
                    ElseIf TypeOf lin Is Form AndAlso DirectCast(lin, Form).IsMdiChild AndAlso Not lin Is activeMdiChild Then
                        ' MDI children are parented to the MdiClient, whose parent is the
                        ' container form. Stopping at an inactive child keeps the walk from
                        ' reaching the container and wrongly returning True.
                        Return False
                    ElseIf lin.Parent Is activeForm Then
                        ' The walk reached a control whose parent is the active form without
                        ' passing through any MDI child.
                        Return True
                    End If

                    lin = lin.Parent
                End While

                Return False

            Catch
            End Try
            Return False
        End Function

        Friend ReadOnly Property IsNotifyIconOwnerFormActive() As Boolean
            Get
                Try
                    ' to avoid a security exception in internet applications
                    ' assert SafeTopLevelWindows rights so we can call Form.ActiveForm
                    '
                    Dim permission As UIPermission = New UIPermission(UIPermissionWindow.SafeTopLevelWindows)
                    permission.Assert()

                    ' get the active form
                    '
                    Dim activeForm As Form = Form.ActiveForm

                    If activeForm IsNot Nothing Then

                        ' get the form containing the toolbars.
                        Dim containingForm As Form = Me.FindForm()

                        If TypeOf activeForm Is UltraToolbarsManager.NotifyIconOwnerForm Then
                            Return True
                        End If

                        ' Walk the owner chain of the active form
                        Dim owner As Form = activeForm.Owner

                        ' The active form counts when it, or any form up its owner chain, is a
                        ' NotifyIconOwnerForm.
                        Do While owner IsNot Nothing

                            If TypeOf owner Is UltraToolbarsManager.NotifyIconOwnerForm Then
                                Return True
                            Else
                                owner = owner.Owner
                            End If

                        Loop

                    End If

                    Return False

                Catch

                End Try

                ' just return false if an exception was thrown
                '
                Return False

            End Get
        End Property

        ''' <summary>
        ''' The cheap checks run before the form activity test, and any failing check returns False.
        ''' </summary>
        Friend Function IsTaskPaneToolbarActive(ByVal toolbar As UltraTaskPaneToolbar) As Boolean
            If toolbar Is Nothing OrElse Not toolbar.VisibleResolved Then Return False

            If Not toolbar.WasEnterInvokedForContentControl Then Return False

            If Me.IsInEditMode Then Return False

            ' If this is not the last active task pane then don't activate this task pane. Otherwise
            ' it causes flicker.
            '
            If toolbar IsNot Me.LastActiveTaskPane Then Return False

            Return Me.IsToolbarFormActiveHelper(toolbar)
        End Function

        Friend Function IsToolbarBeingDragged(ByVal toolbar As UltraToolbar) As Boolean
            Return Not Me._toolbarBeingDragged Is Nothing AndAlso ReferenceEquals(Me._toolbarBeingDragged, toolbar)
        End Function

        Private Function IsToolbarFormActiveHelper(ByVal toolbar As UltraToolbar) As Boolean
            Dim form As Form

            ' A floating toolbar's form is its floating window. If none is found, the helper gets
            ' Nothing and returns False.
            If toolbar.DockedPosition = DockedPosition.Floating Then
                form = Me.GetFloatingWindow(toolbar)
            Else
                form = Me.FindForm()
            End If

            Return Me.IsFormActiveHelper(form)
        End Function


        Friend Function IsTearawayBeingDragged(ByVal tearaway As TearawayToolBase) As Boolean
            Return Not Me.tearawayBeingDragged Is Nothing AndAlso ReferenceEquals(Me.tearawayBeingDragged, tearaway)
        End Function
        Friend Function IsToolBeingDragged() As Boolean
            Return Not Me.toolBeingDragged Is Nothing
        End Function


        Friend Function IsToolBeingDragged(ByVal tool As ToolBase) As Boolean
            Return Not Me.toolBeingDragged Is Nothing AndAlso ReferenceEquals(Me.toolBeingDragged, tool)
        End Function

        Friend Shared Function LightenColor(ByVal color As Color) As Color

            Return LightenColor(color, 5)

        End Function

        Friend Shared Function LightenColor(ByVal color As Color, ByVal amount As Integer) As Color

            ' Alpha is kept and each channel is capped at 255, so (250,100,0) plus 5 gives
            ' (255,105,5). There is no lower cap: a negative amount that takes a channel below
            ' zero makes FromArgb throw ArgumentException.
            Return System.Drawing.Color.FromArgb(color.A, _
                System.Math.Min(color.R + amount, 255), _
                System.Math.Min(color.G + amount, 255), _
                System.Math.Min(color.B + amount, 255))

        End Function

        ''' <summary>
        ''' appearance is read only when font is Nothing and a container exists, so it may be
        ''' Nothing when a font is supplied.
        ''' </summary>
        Friend Function MeasureString(ByVal appearance As AppearanceData, ByVal font As Font, ByVal stringToMeasure As String) As Size
            Dim g As Graphics = DrawUtility.GetCachedGraphics(DockWithinContainer)
            Dim libFont As Font
            Dim libFontDisposeNeeded As Boolean = False
            Dim result As Size

            If font IsNot Nothing Then

                libFont = font

            ElseIf Me.DockWithinContainer Is Nothing Then
                ' If the container is nothing, use the default font.
                '
                libFont = System.Windows.Forms.Control.DefaultFont
            Else
                ' Only a font created here is disposed. A font passed in and MenuFont are left to
                ' their owners.
                libFont = appearance.CreateFont(MenuFont)

                If libFont Is Nothing Then

                    libFont = MenuFont

                Else
                    libFontDisposeNeeded = True
                End If
            End If


            Dim sf As New StringFormat()
            ' With HotkeyPrefix.Show the ampersand mnemonic is not measured, so "&File" measures
            ' like "File".
            sf.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show

            If Not DrawString Is Nothing Then
                result = DrawString.Measure(g, libFont, sf, stringToMeasure)
            Else
                result = Size.Ceiling(DrawUtility.MeasureString(g, stringToMeasure, libFont, 10000, sf))
            End If
            sf.Dispose()
            ' Padding is 3 pixels, or 10 for bold fonts. A measured bold width of 40 becomes 50.
            result.Width += 3
            If libFont.Bold Then
                result.Width += 7
            End If

            DrawUtility.ReleaseCachedGraphics(g)

            If libFontDisposeNeeded Then libFont.Dispose()

            Return result
        End Function


        Friend Sub NotifyAccessibilityFocusChange()
            If Me.HasFocusedAccessibleObject() Then
                ' Notify the accessibility clients that the focus has changed.
                Me.NotifyAccessibilityClients(AccessibleEvents.Focus)
            End If
        End Sub

        Friend Sub NotifyAccessibilityClients(ByVal eventID As AccessibleEvents)
            If Not Me.dockAreas Is Nothing Then
                For Each dockArea As UltraToolbarsDockArea In Me.dockAreas

                    ' Only dock areas docked at the top raise the accessibility event, passing
                    ' their ToolbarCount as the child id.
                    If Not dockArea Is Nothing AndAlso dockArea.DockedPosition = DockedPosition.Top Then
                        dockArea.AccessibilityNotifyClientsInternal(eventID, dockArea.ToolbarCount)
                    End If

                Next dockArea
            End If
        End Sub

        Friend Sub OnCustomizeDialogMouseDown(ByVal e As MouseEventArgs)
        End Sub

        Friend Sub OnCustomizeDialogMouseMove(ByVal e As MouseEventArgs)
            ' Only one operation is forwarded, with the precedence tool drag, then tool resize,
            ' then toolbar drag.
            If Not Me.toolBeingDragged Is Nothing Then
                Me.OnDragToolMove()
            ElseIf Not Me.toolBeingResized Is Nothing Then
                Me.OnResizeToolMove()
            ElseIf Not Me._toolbarBeingDragged Is Nothing Then
                Me.OnDragToolbarMove()
            End If
        End Sub

        Friend Sub OnCustomizeDialogMouseUp(ByVal e As MouseEventArgs)
            If Not Me.toolBeingDragged Is Nothing Then
                Me.OnDragToolEnd()
            ElseIf Not Me.toolBeingResized Is Nothing Then
                Me.OnResizeToolEnd()
            ElseIf Not Me._toolbarBeingDragged Is Nothing Then
                Me.OnDragToolbarEnd()
            End If
        End Sub

        Friend Sub OnDragTearawayBegin(ByVal tearaway As TearawayToolBase, ByVal tearawayDragOffset As Point, ByVal tearawayDragThreshholdRect As Rectangle)
            ' hold on to the toolbar with capture since we are tearing the
            ' toolbar away
            Me.holdToolbarWithCapture = Me._toolbarWithCapture
            ' The capture is saved and cleared before the tool is deactivated below, so the
            ' deactivation runs with no capture toolbar set.
            Me._toolbarWithCapture = Nothing

            ' Added following so the BaseAppState goes back to ReadyToActivate in ToolActivate/ToolDeactivate
            Me.InternalSetActiveTool(Nothing, True, True)

            ' Save off the drag offset relative to the mouse so we can position
            ' the window appropriately while dragging it in the mousemove handler.
            '
            Me.tearawayDragOffset = tearawayDragOffset
            Me.tearawayBeingDragged = tearaway
            Me.tearawayCapturePoint = System.Windows.Forms.Control.MousePosition

            ' set the tearawayDragThreshhold so we will tear the toolbar away
            ' the next time we get a MouseMove event
            '
            Me.tearawayDragThreshholdRect = tearawayDragThreshholdRect

            Me.tearawayDragIsPending = True

            ' Otherwise after the user attaches the tool to the popup menu and drags it away, the attach
            ' tool dropdown pops up again.
            '
            DropDownManager.SuspendAutoCloseUp()

            ' StartDrag is raised after the drag state is set, so handlers already see the
            ' tearaway as being dragged.
            Me.FireEvent(ToolbarEventIds.ToolbarModified, New ToolbarModifiedEventArgs(tearaway.TearawayToolbar, ToolbarChangeType.StartDrag))

            If Me.Customizing AndAlso Not Me.CustomizeDialog Is Nothing Then
                'No listbox item to select...
                Me.CustomizeDialog.DragItemStart(DragItemType.TearawayToolbar)
            End If
        End Sub

    End Class

End Namespace
