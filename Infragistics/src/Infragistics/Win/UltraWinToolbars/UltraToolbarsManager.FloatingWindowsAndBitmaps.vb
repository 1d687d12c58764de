' Part of the toolbars manager that creates and tears down the pieces it owns outside the toolbars
' themselves: floating toolbar windows, the four dock areas, pager controls and embedded-resource
' images. Floating windows live in floatingWindowsField with Closed and Disposed handlers
' attached. Every destroy path detaches those handlers before closing and disposing, so the
' manager's own handlers are not re-entered during teardown. Images are loaded lazily by
' GetCachedBitmap into parallel arrays indexed by CachedBitmapIndex, and the public-facing getters
' such as GetArrowBitmap only choose an index. The rest are helpers for undoing an MDI merge,
' cycling through toolbars, finding edges and dock targets under the mouse, turning hooked mouse
' messages into events on floating windows, and deciding whether keyboard focus sits on a toolbar
' element.
Option Strict On

#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Infragistics.Win
Imports Infragistics.Shared

#End Region ' Imports

Namespace Infragistics.Win.UltraWinToolbars

    Partial Public Class UltraToolbarsManager
        Inherits UltraComponentControlManagerBase
        Implements IUltraLicensedComponent, System.ComponentModel.ISupportInitialize, IToolsCollectionOwner, System.ComponentModel.IExtenderProvider, System.Windows.Forms.IMessageFilter, IImageListProvider, IPopupItemProvider

#Region "Private Variables"

        Private toolbarsField As ToolbarsCollection
        ''' <summary>
        ''' Container whose Controls collection holds the dock areas; DestroyDockingAreas removes
        ''' them from it directly when no designer host is present.
        ''' </summary>
        Private dockWithinContainerField As Control
        ''' <summary>
        ''' Open floating windows; DestroyFloatingWindows and DestroyFloatingWindowForToolbar remove
        ''' entries from it after detaching their event handlers.
        ''' </summary>
        Private floatingWindowsField As ArrayList
        Private toolbarListMenuAgentField As ToolbarListMenuAgent

#End Region '   Private Variables

#Region "Methods"

#Region "Private"

        ''' <summary>
        ''' Returns the full floating window when it can be built and otherwise the base window, so
        ''' callers still get a floating window when the richer one fails. The result can still be
        ''' Nothing, because both creators swallow their exceptions.
        ''' </summary>
        Private Function CreateFloatingToolbarWindow(ByVal toolbar As UltraToolbar) As FloatingToolbarWindowBase
            Try
                ' The assert covers code run from this frame until the method returns, so both
                ' constructors called below run under it; if the assert itself throws, the catch
                ' falls back to the base window.
                Dim sec As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
                sec.Assert()

                Return If(CreateFloatingToolbarWindowFull(toolbar), CreateFloatingToolbarWindowBase(toolbar))
            Catch

                Return CreateFloatingToolbarWindowBase(toolbar)
            End Try
        End Function 'CreateFloatingToolbarWindow

        ''' <summary>
        ''' Any exception from the constructor becomes Nothing, which makes the caller try the base
        ''' window instead.
        ''' </summary>
        Private Function CreateFloatingToolbarWindowFull(ByVal toolbar As UltraToolbar) As FloatingToolbarWindowBase
            Try
                Return New FloatingToolbarWindow(toolbar)
            Catch
                Return Nothing
            End Try
        End Function


        ''' <summary>
        ''' Any exception from the constructor becomes Nothing, so the caller can receive Nothing if
        ''' both constructors fail.
        ''' </summary>
        Private Function CreateFloatingToolbarWindowBase(ByVal toolbar As UltraToolbar) As FloatingToolbarWindowBase
            Try
                Return New FloatingToolbarWindowBase(toolbar)
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Resolves a three-state value: Default yields the caller's defaultValue, and False or
        ''' True map directly. Any other value falls into Case Else, which returns True.
        ''' </summary>
        Private Function DefaultableBooleanToBool(ByVal defaultableBoolean As DefaultableBoolean, ByVal defaultValue As Boolean) As Boolean

            Select Case defaultableBoolean
                Case DefaultableBoolean.Default : Return defaultValue
                Case DefaultableBoolean.False : Return False
                Case DefaultableBoolean.True : Return True
                Case Else
                    Debug.Assert(False, "Why did we get here?")
                    Return True
            End Select

        End Function 'DefaultableBooleanToBool

        ''' <summary>
        ''' Removes up to four dock areas. Each is first unhooked from this manager, then destroyed
        ''' through the designer host if there is one, or otherwise reparented, removed from its
        ''' container and disposed by hand. Each slot in dockAreas is cleared, so a second call does
        ''' nothing.
        ''' </summary>
        Private Sub DestroyDockingAreas()
            Dim host As IDesignerHost = Me.DesignerHost
            Dim dockArea As UltraToolbarsDockArea
            Dim transaction As DesignerTransaction = Nothing

            If host IsNot Nothing Then
                ' At design time all removals share one designer transaction, so they commit or
                ' cancel as a unit.
                transaction = host.CreateTransaction()
            End If

            Try
                For i As Integer = 0 To 3
                    dockArea = Me.dockAreas(i)

                    If dockArea IsNot Nothing Then
                        dockArea.ToolbarsManager = Nothing

                        If host IsNot Nothing Then
                            host.DestroyComponent(dockArea)
                        Else
                            ' Without a designer the contained controls are handed back before the
                            ' dock area is disposed, so they are not disposed along with it.
                            dockArea.ReparentContainedControls(False)
                            Me.dockWithinContainerField.Controls.Remove(dockArea)
                            dockArea.Dispose()
                        End If

                        Me.dockAreas(i) = Nothing
                    End If
                Next

                If transaction IsNot Nothing Then
                    transaction.Commit()
                End If
            Catch
                If transaction IsNot Nothing Then
                    transaction.Cancel()
                End If
            End Try
        End Sub 'DestroyDockingAreas

        ''' <summary>
        ''' Takes a snapshot of the list and empties it before closing anything. Because the Closed
        ''' and Disposed handlers are removed first, closing each window does not call back into the
        ''' manager's close or dispose handling.
        ''' </summary>
        Private Sub DestroyFloatingWindows()
            If Me.floatingWindowsField IsNot Nothing AndAlso Me.floatingWindowsField.Count > 0 Then
                Dim windows(Me.floatingWindowsField.Count - 1) As FloatingToolbarWindowBase
                Me.floatingWindowsField.CopyTo(windows)
                Me.floatingWindowsField.Clear()

                For Each floatingWindow As FloatingToolbarWindowBase In windows
                    RemoveHandler floatingWindow.Closed, AddressOf Me.OnFloatingWindowClosed
                    RemoveHandler floatingWindow.Disposed, AddressOf Me.OnFloatingWindowDisposed
                    floatingWindow.Close()
                    floatingWindow.Dispose()
                Next
            End If
        End Sub 'DestroyFloatingWindows

        ''' <summary>
        ''' Same snapshot-then-clear pattern for pager controls: the values are copied out, the
        ''' dictionary is emptied, then each control is disposed.
        ''' </summary>
        Private Sub DestroyToolbarPagerControls()
            If Me.toolbarPagerControlsList IsNot Nothing AndAlso Me.toolbarPagerControlsList.Count > 0 Then
                Dim pagerControls(Me.toolbarPagerControlsList.Count - 1) As Infragistics.Win.Pager.UltraPagerContentControl
                Me.toolbarPagerControlsList.Values.CopyTo(pagerControls, 0)
                Me.toolbarPagerControlsList.Clear()

                For Each pagerControl As Infragistics.Win.Pager.UltraPagerContentControl In pagerControls
                    pagerControl.Dispose()
                Next
            End If
        End Sub 'DestroyToolbarPagerControls

        ''' <summary>
        ''' Undoes an MDI merge in a fixed order. First popup menus and their items, then top-level
        ''' tools, then the merged tools. Next, OnBeforeMdiMergeDisconnect runs on every toolbar
        ''' before any toolbar changes, then each toolbar is reset, and then
        ''' OnAfterMdiMergeDisconnect runs on every toolbar. Last, floating windows whose toolbars
        ''' are no longer visible are destroyed.
        ''' </summary>
        Private Sub DisconnectMergedTools()
            Dim popupMenu As PopupMenuTool

            For Each tool As ToolBase In Me.Tools
                popupMenu = TryCast(tool, PopupMenuTool)

                If popupMenu IsNot Nothing Then
                    popupMenu.IsReplacedByMdiChildMenu = False

                    For Each menuTool As ToolBase In popupMenu.Tools
                        If Not menuTool.IsMdiMergeTool Then
                            ' After the merge is removed, an item flagged MergeAsChildTool stays
                            ' hidden and every other item becomes visible.
                            menuTool.IsHiddenByMdiMerge = menuTool.MergeAsChildTool
                        End If
                    Next

                    ' Bumping the version marks the menu's tool collection as changed after the
                    ' visibility flags above were rewritten.
                    popupMenu.Tools.BumpVersion()
                End If

                ' Tools created for the merge lose their link to the underlying tool. Ordinary
                ' tools are unhidden and unlinked only if they still hold an underlying tool.
                If tool.IsMdiMergeTool Then
                    tool.InternalSetUnderlyingTool(Nothing)
                Else
                    tool.IsHiddenByMdiMerge = False

                    If tool.UnderlyingToolRaw IsNot Nothing Then
                        tool.InternalSetUnderlyingTool(Nothing)
                    End If
                End If
            Next

            For Each mergedTool As ToolBase In Me.MergedTools
                mergedTool.InternalSetUnderlyingTool(Nothing)
                mergedTool.IsHiddenByMdiMerge = False
            Next

            For Each toolbar As UltraToolbar In Me.Toolbars
                toolbar.OnBeforeMdiMergeDisconnect()
            Next

            For Each toolbar As UltraToolbar In Me.Toolbars
                toolbar.InternalSetUnderlyingToolbar(Nothing)
                toolbar.IsHiddenByMdiMerge = False

                For Each toolbarTool As ToolBase In toolbar.Tools
                    If toolbarTool.IsMdiMergeTool Then
                        toolbarTool.InternalSetUnderlyingTool(Nothing)
                    Else
                        toolbarTool.IsHiddenByMdiMerge = toolbarTool.MergeAsChildTool

                        If toolbarTool.UnderlyingToolRaw IsNot Nothing Then
                            toolbarTool.InternalSetUnderlyingTool(Nothing)
                        End If
                    End If
                Next
            Next

            For Each toolbar As UltraToolbar In Me.Toolbars
                toolbar.OnAfterMdiMergeDisconnect()
            Next

            Dim index As Integer = 0
            Dim floatingWindow As FloatingToolbarWindowBase

            ' A While loop with a manual index is used because the list shrinks while it is being
            ' walked.
            While index < Me.FloatingWindows.Count
                floatingWindow = TryCast(Me.FloatingWindows(index), FloatingToolbarWindowBase)

                If floatingWindow IsNot Nothing AndAlso Not floatingWindow.Toolbar.VisibleResolved Then
                    Me.DestroyFloatingWindowForToolbar(floatingWindow.Toolbar)
                    ' DestroyFloatingWindowForToolbar removes the window from
                    ' floatingWindowsField. The decrement, followed by the increment below,
                    ' re-examines the slot the next window shifts into, so no window is skipped.
                    index -= 1
                End If

                index += 1
            End While
        End Sub 'DisconnectMergedTools

        ''' <summary>
        ''' SystemEvents is a static event, so a handler left attached keeps this manager reachable.
        ''' Setting the field to Nothing makes repeated calls do nothing.
        ''' </summary>
        Private Sub DisposeUserPrefChanged()
            If Me.userPreferenceChangedHandler IsNot Nothing Then
                RemoveHandler SystemEvents.UserPreferenceChanged, Me.userPreferenceChangedHandler
                Me.userPreferenceChangedHandler = Nothing
            End If
        End Sub 'DisposeUserPrefChanged

        ''' <summary>
        ''' Returns the first of the four dock areas, in index order, that reports the point as a
        ''' drop target for the toolbar being dragged. It returns Nothing when toolbars are locked
        ''' or when no area matches.
        ''' </summary>
        Private Function DockAreaFromDragPoint(ByVal point As Point) As UltraToolbarsDockArea
            If Me.LockToolbars Then
                Return Nothing
            End If

            Dim dockArea As UltraToolbarsDockArea

            For i As Integer = 0 To 3
                dockArea = Me.dockAreas(i)

                If dockArea IsNot Nothing AndAlso dockArea.IsDragOverPoint(point, Me.toolbarBeingDragged) Then
                    Return dockArea
                End If
            Next

            Return Nothing
        End Function 'DockAreaFromDragPoint

        ''' <summary>
        ''' Acts only when the resolved hide setting differs from the last one applied. Before
        ''' initialization nothing is recorded, so a change made then takes effect on the first call
        ''' after initialization.
        ''' </summary>
        Private Sub EvaluateToolbarVisibility()
            Dim hideToolbars As Boolean = Me.HideToolbarsResolved

            If Me.Initialized AndAlso hideToolbars <> Me.lastHideToolbarsSetting Then
                If hideToolbars Then
                    ' Before hiding, edit mode is ended and popups are closed, so no editor or
                    ' dropdown is left open on a toolbar that disappears.
                    Me.ForceExitEditMode()
                    Me.PopupManager.CloseAllPopups()
                    Me.ShowFloatingWindows(False)
                Else
                    Me.ShowFloatingWindows(True)
                End If

                Dim dockArea As UltraToolbarsDockArea

                ' Dock areas are resized in both directions, because showing or hiding toolbars
                ' changes how much room they need.
                For i As Integer = 0 To 3
                    dockArea = Me.dockAreas(i)

                    If dockArea IsNot Nothing Then
                        dockArea.RefreshDockAreaSize()
                    End If
                Next

                Me.lastHideToolbarsSetting = hideToolbars
            End If
        End Sub 'EvaluateToolbarVisibility

        ''' <summary>
        ''' Loads an image from the assembly's manifest resources on first request and keeps it for
        ''' later calls. An index with no case returns Nothing without caching, and a missing
        ''' resource leaves the slot empty, so both are looked up again on every call.
        ''' </summary>
        Private Function GetCachedBitmap(ByVal index As CachedBitmapIndex) As Image
            If Me.cachedBitmaps(CInt(index)) Is Nothing Then
                Dim resourceName As String
                Dim managerType As Type
                Dim stream As IO.Stream

                Select Case index
                    Case CachedBitmapIndex.DefaultForm
                        resourceName = "DefaultForm.ico"
                    Case CachedBitmapIndex.CloseWindow
                        resourceName = "CloseWindow.ico"
                    Case CachedBitmapIndex.RestoreWindow
                        resourceName = "RestoreWindow.ico"
                    Case CachedBitmapIndex.MaximizeWindow
                        resourceName = "MaximizeWindow.ico"
                    Case CachedBitmapIndex.MinimizeWindow
                        resourceName = "MinimizeWindow.ico"
                    ' Several indexes share one resource: each group is loaded from a single icon
                    ' and differs only by the rotation applied below.
                    Case CachedBitmapIndex.ChevronDownLarge, CachedBitmapIndex.ChevronRightLarge
                        resourceName = "ChevronLarge.ico"
                    Case CachedBitmapIndex.ChevronDownSmall, CachedBitmapIndex.ChevronRightSmall
                        resourceName = "ChevronSmall.ico"
                    Case CachedBitmapIndex.ArrowRightSmall, CachedBitmapIndex.ArrowDownSmall, CachedBitmapIndex.ArrowLeftSmall, CachedBitmapIndex.ArrowUpSmall
                        resourceName = "ArrowSmall.ico"
                    Case CachedBitmapIndex.ArrowRightMedium, CachedBitmapIndex.ArrowDownMedium, CachedBitmapIndex.ArrowLeftMedium, CachedBitmapIndex.ArrowUpMedium
                        resourceName = "ArrowMedium.ico"
                    Case CachedBitmapIndex.ArrowRightExtraLarge, CachedBitmapIndex.ArrowDownExtraLarge, CachedBitmapIndex.ArrowLeftExtraLarge, CachedBitmapIndex.ArrowUpExtraLarge
                        resourceName = "ArrowExtraLarge.ico"
                    Case CachedBitmapIndex.ArrowRightLarge, CachedBitmapIndex.ArrowDownLarge, CachedBitmapIndex.ArrowLeftLarge, CachedBitmapIndex.ArrowUpLarge
                        resourceName = "ArrowLarge.ico"
                    Case CachedBitmapIndex.CheckMark
                        resourceName = "CheckMark.ico"
                    Case CachedBitmapIndex.DefaultButtonImage
                        resourceName = "DefaultButtonImage.ico"
                    Case CachedBitmapIndex.DefaultVerticalTextboxToolImage
                        resourceName = "DefaultVerticalTextboxToolImage.ico"
                    Case CachedBitmapIndex.DefaultPopupColorPicker
                        resourceName = "PopupColorPicker.ico"
                    Case CachedBitmapIndex.QuickCustomizeHorzBumpedLarge2003, CachedBitmapIndex.QuickCustomizeVertBumpedLarge2003
                        resourceName = "QuickCustomizeBumpedLarge2003.ico"
                    Case CachedBitmapIndex.QuickCustomizeHorzBumpedSmall2003, CachedBitmapIndex.QuickCustomizeVertBumpedSmall2003
                        resourceName = "QuickCustomizeBumpedSmall2003.ico"
                    Case CachedBitmapIndex.QuickCustomizeHorzLarge2003, CachedBitmapIndex.QuickCustomizeVertLarge2003
                        resourceName = "QuickCustomizeLarge2003.ico"
                    Case CachedBitmapIndex.QuickCustomizeHorzSmall2003, CachedBitmapIndex.QuickCustomizeVertSmall2003
                        resourceName = "QuickCustomizeSmall2003.ico"
                    Case CachedBitmapIndex.TaskPaneNavigationHome
                        resourceName = "Images.TaskPaneHome.ico"
                    Case CachedBitmapIndex.TaskPaneNavigationBack
                        resourceName = "Images.TaskPaneBack.ico"
                    Case CachedBitmapIndex.TaskPaneNavigationForward
                        resourceName = "Images.TaskPaneForward.ico"
                    Case CachedBitmapIndex.TaskPaneNavigationHome2003
                        resourceName = "Images.TaskPaneHome2003.ico"
                    Case CachedBitmapIndex.TaskPaneNavigationBack2003
                        resourceName = "Images.TaskPaneBack2003.ico"
                    Case CachedBitmapIndex.TaskPaneNavigationForward2003
                        resourceName = "Images.TaskPaneForward2003.ico"
                    Case Else
                        Return Nothing
                End Select

                managerType = GetType(UltraToolbarsManager)
                ' The stream is kept in cachedBitmapStreams next to the image, because an image
                ' created with Image.FromStream relies on its source stream staying open.
                Me.cachedBitmapStreams(CInt(index)) = managerType.Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, resourceName)
                stream = Me.cachedBitmapStreams(CInt(index))

                If stream IsNot Nothing Then
                    Me.cachedBitmaps(CInt(index)) = Image.FromStream(stream)

                    ' Each resource is stored pointing right, which is why the Right and Horz
                    ' variants get no case. Down is rotated 90, Left 180, Up 270, and the vertical
                    ' quick-customize images are rotated 90 and flipped horizontally.
                    Select Case index
                        Case CachedBitmapIndex.ChevronDownLarge, CachedBitmapIndex.ChevronDownSmall, CachedBitmapIndex.ArrowDownSmall, CachedBitmapIndex.ArrowDownMedium, CachedBitmapIndex.ArrowDownExtraLarge, CachedBitmapIndex.ArrowDownLarge
                            Me.cachedBitmaps(CInt(index)).RotateFlip(RotateFlipType.Rotate90FlipNone)
                        Case CachedBitmapIndex.ArrowLeftSmall, CachedBitmapIndex.ArrowLeftMedium, CachedBitmapIndex.ArrowLeftExtraLarge, CachedBitmapIndex.ArrowLeftLarge
                            Me.cachedBitmaps(CInt(index)).RotateFlip(RotateFlipType.Rotate180FlipNone)
                        Case CachedBitmapIndex.ArrowUpSmall, CachedBitmapIndex.ArrowUpMedium, CachedBitmapIndex.ArrowUpExtraLarge, CachedBitmapIndex.ArrowUpLarge
                            Me.cachedBitmaps(CInt(index)).RotateFlip(RotateFlipType.Rotate270FlipNone)
                        Case CachedBitmapIndex.QuickCustomizeVertSmall2003, CachedBitmapIndex.QuickCustomizeVertLarge2003, CachedBitmapIndex.QuickCustomizeVertBumpedSmall2003, CachedBitmapIndex.QuickCustomizeVertBumpedLarge2003
                            Me.cachedBitmaps(CInt(index)).RotateFlip(RotateFlipType.Rotate90FlipX)
                    End Select
                End If
            End If

            Return Me.cachedBitmaps(CInt(index))
        End Function 'GetCachedBitmap

        ''' <summary>
        ''' Walks circularly through the toolbars, starting just past startingToolbar. It visits at
        ''' most count - 1 others, so the start itself is never returned from the loop. When no
        ''' toolbar qualifies, startingToolbar comes back.
        ''' </summary>
        Private Function GetNextToolbar(ByVal startingToolbar As UltraToolbar, ByVal forward As Boolean, ByVal visibleOnly As Boolean) As UltraToolbar
            Dim count As Integer = Me.Toolbars.Count
            Dim index As Integer = Me.Toolbars.IndexOf(startingToolbar)
            Dim increment As Integer = If(forward, 1, -1)

            ' Adding count keeps index non-negative, so Mod never yields a negative slot. For
            ' example, with 3 toolbars, a start at 0 and backward movement: 0 - 1 + 3 = 2 visits
            ' slot 2, then slot 1.
            index += increment + count

            ' With 0 or 1 toolbars this loop does not run, and the start is returned unchanged.
            For i As Integer = 0 To count - 2
                Dim toolbar As UltraToolbar = Me.Toolbars(index Mod count)

                If Not visibleOnly OrElse toolbar.Visible Then
                    Return toolbar
                End If

                index += increment
            Next

            Return startingToolbar
        End Function 'GetNextToolbar

        ''' <summary>
        ''' Climbs from a tool to the toolbar that ultimately hosts it. Menus are followed through
        ''' their owning menu, and popup toolbars torn away from a tool are followed through that
        ''' tool. A toolbar inside a task pane resolves to the task pane toolbar. The result is
        ''' Nothing when no owner is found.
        ''' </summary>
        Private Function GetRootToolbar(ByVal tool As ToolBase) As UltraToolbar
            If tool Is Nothing Then
                Return Nothing
            End If

            If tool.OwnerIsMenu Then
                Return Me.GetRootToolbar(tool.OwningMenu)
            End If

            If tool.OwnerIsToolbar AndAlso tool.OwningToolbar.ToolbarType = ToolbarType.Popup AndAlso tool.OwningToolbar.TearawayToolOwner IsNot Nothing Then
                Return Me.GetRootToolbar(tool.OwningToolbar.TearawayToolOwner)
            End If

            If tool.OwnerIsToolbar AndAlso tool.OwningToolbar.OwningTaskPaneToolbar IsNot Nothing Then
                Return tool.OwningToolbar.OwningTaskPaneToolbar
            End If

            If tool.OwnerIsToolbarInternal Then
                Return tool.OwningToolbarInternal
            End If

            Return Nothing
        End Function 'GetRootToolbar

        ''' <summary>
        ''' Depth-first search that appends every Windows Forms ToolBar in the tree to
        ''' toolbarControls. It also descends into each ToolBar's own children.
        ''' </summary>
        Private Sub GetToolbarControls(ByVal toolbarControls As ArrayList, ByVal controls As Control.ControlCollection)
            For Each childControl As Control In controls
                If TypeOf childControl Is System.Windows.Forms.ToolBar Then
                    toolbarControls.Add(childControl)
                End If

                If childControl.Controls.Count > 0 Then
                    Me.GetToolbarControls(toolbarControls, childControl.Controls)
                End If
            Next
        End Sub 'GetToolbarControls

#End Region ' Private

#Region "Internal"

        ''' <summary>
        ''' Saves the window's current location into the toolbar before closing it, so the toolbar
        ''' keeps its floating position for the next time it floats. The handlers are detached
        ''' first, so closing does not run the manager's close handling.
        ''' </summary>
        Friend Sub DestroyFloatingWindowForToolbar(ByVal toolbar As UltraToolbar)
            Dim floatingWindow As FloatingToolbarWindowBase = Me.GetFloatingWindow(toolbar)

            If floatingWindow IsNot Nothing Then
                toolbar.InternalSetFloatingLocation(floatingWindow.Location)
                RemoveHandler floatingWindow.Closed, AddressOf Me.OnFloatingWindowClosed
                RemoveHandler floatingWindow.Disposed, AddressOf Me.OnFloatingWindowDisposed
                floatingWindow.Close()
                floatingWindow.Dispose()
                Me.floatingWindowsField.Remove(floatingWindow)
            End If
        End Sub 'DestroyFloatingWindowForToolbar

        Friend Sub DestroyPagerControlForToolbar(ByVal toolbar As UltraToolbar)
            Me.DestroyPagerControlForToolbar(toolbar, Me.GetToolbarDockArea(toolbar))
        End Sub 'DestroyPagerControlForToolbar

        ''' <summary>
        ''' Disposes the toolbar's pager control and drops it from the pager list. Nothing happens
        ''' when the toolbar has no pager control.
        ''' </summary>
        Friend Sub DestroyPagerControlForToolbar(ByVal toolbar As UltraToolbar, ByVal dockArea As UltraToolbarsDockArea)
            Dim pagerControl As Infragistics.Win.Pager.UltraPagerContentControl = Me.GetToolbarPagerControl(toolbar)

            If pagerControl IsNot Nothing Then
                pagerControl.Dispose()
                Me.ToolbarPagerControlList.Remove(toolbar)
            End If
        End Sub 'DestroyPagerControlForToolbar

        ''' <summary>
        ''' Checks the edges in the order Left, Right, Top, Bottom and returns the first hit. Near a
        ''' corner of an element that resizes both ways, the left or right edge therefore wins over
        ''' top or bottom. Elements that do not provide resize info always give Undefined.
        ''' </summary>
        Friend Shared Function ElementEdgeContainingPoint(ByVal element As UIElement, ByVal point As Point) As ToolResizeEdges
            Dim resizeInfo As IProvideToolElementResizeInfo = TryCast(element, IProvideToolElementResizeInfo)

            If resizeInfo Is Nothing Then
                Return ToolResizeEdges.Undefined
            End If

            If resizeInfo.CanResizeWidth AndAlso PointInToolResizeArea(ToolResizeEdges.Left, element.Rect, point) Then
                Return ToolResizeEdges.Left
            End If

            If resizeInfo.CanResizeWidth AndAlso PointInToolResizeArea(ToolResizeEdges.Right, element.Rect, point) Then
                Return ToolResizeEdges.Right
            End If

            If resizeInfo.CanResizeHeight AndAlso PointInToolResizeArea(ToolResizeEdges.Top, element.Rect, point) Then
                Return ToolResizeEdges.Top
            End If

            If resizeInfo.CanResizeHeight AndAlso PointInToolResizeArea(ToolResizeEdges.Bottom, element.Rect, point) Then
                Return ToolResizeEdges.Bottom
            End If

            Return ToolResizeEdges.Undefined
        End Function 'ElementEdgeContainingPoint

        ''' <summary>
        ''' Turns a hooked mouse message into a direct call on the floating window. Windows that are
        ''' missing, disposed or disposing are skipped. MouseDoubleClick, and any action other than
        ''' down, up or move, is not forwarded.
        ''' </summary>
        Friend Sub ForwardMouseHookMessageToFloatingWindow(ByVal e As UltraToolbarsManager.MouseHookEventArgs, ByVal floatingWindow As FloatingToolbarWindowBase)
            If floatingWindow Is Nothing OrElse floatingWindow.IsDisposed OrElse floatingWindow.Disposing Then
                Return
            End If

            ' The hook reports a screen point; it is converted to the window's client coordinates.
            ' The synthesized args always use a click count of 1 and a wheel delta of 0.
            Dim clientPoint As Point = floatingWindow.PointToClient(e.Point)
            Dim mouseArgs As New MouseEventArgs(Me.GetMouseButtonFromMouseMessage(e.MessageId), 1, clientPoint.X, clientPoint.Y, 0)
            Dim action As MouseAction = Me.GetMouseActionFromMouseMessage(e)

            Select Case action
                Case MouseAction.MouseDown
                    floatingWindow.ForwardMouseDownMessage(mouseArgs)
                Case MouseAction.MouseUp
                    floatingWindow.ForwardMouseUpMessage(mouseArgs)
                Case MouseAction.MouseMove
                    floatingWindow.ForwardMouseMoveMessage(mouseArgs)
            End Select
        End Sub 'ForwardMouseHookMessageToFloatingWindow

        ''' <summary>
        ''' Lists the container controls in the designer that no other toolbars manager already uses
        ''' as its dock container. At run time, with no designer host, the list is empty.
        ''' </summary>
        Friend Function GetAvailableContainers() As Control()
            Dim host As IDesignerHost = Me.DesignerHost

            If host Is Nothing Then
                Return New Control() {}
            End If

            Dim componentControl As Control
            Dim otherManager As UltraToolbarsManager
            Dim componentCount As Integer = host.Container.Components.Count
            Dim containerCount As Integer = 0
            Dim managerCount As Integer = 0
            ' Both arrays are sized to the component count because neither list can be longer than
            ' that. containerCount and managerCount track how many slots are actually filled.
            Dim containers(componentCount - 1) As Control
            Dim managers(componentCount - 1) As UltraToolbarsManager
            Dim i As Integer

            For i = 0 To componentCount - 1
                componentControl = TryCast(host.Container.Components(i), Control)

                If componentControl Is Nothing Then
                    otherManager = TryCast(host.Container.Components(i), UltraToolbarsManager)

                    If otherManager IsNot Nothing AndAlso otherManager IsNot Me Then
                        managers(managerCount) = otherManager
                        managerCount += 1
                    End If
                ElseIf Not TypeOf componentControl Is Infragistics.Win.UltraWinDock.IDockingArea Then
                    If TypeOf componentControl Is IContainerControl OrElse TypeOf componentControl Is ContainerControl Then
                        containers(containerCount) = componentControl
                        containerCount += 1
                    End If
                End If
            Next

            Dim removedCount As Integer = 0
            Dim managerIndex, containerIndex As Integer

            ' Containers claimed by another manager are set to Nothing and counted. For example, 3
            ' containers with 1 claimed give resultCount 2, and the compaction below copies the 2
            ' survivors in their original order.
            For managerIndex = 0 To managerCount - 1
                For containerIndex = 0 To containerCount - 1
                    If containers(containerIndex) IsNot Nothing AndAlso managers(managerIndex).DockWithinContainer Is containers(containerIndex) Then
                        containers(containerIndex) = Nothing
                        removedCount += 1
                    End If
                Next
            Next

            Dim resultIndex As Integer = 0
            Dim resultCount As Integer = containerCount - removedCount
            ' When resultCount is 0 this declares an empty array, so the method never returns
            ' Nothing.
            Dim result(resultCount - 1) As Control

            If resultCount > 0 Then
                For r As Integer = 0 To containerCount - 1
                    If containers(r) IsNot Nothing Then
                        result(resultIndex) = containers(r)
                        resultIndex += 1
                    End If
                Next
            End If

            Return result
        End Function 'GetAvailableContainers

        ''' <summary>
        ''' Maps size and orientation to a cached-bitmap index. An unrecognized size uses the small
        ''' set, and an unrecognized orientation uses the right-pointing arrow.
        ''' </summary>
        Friend Function GetArrowBitmap(ByVal orientation As ArrowUIElement.ArrowOrientation, ByVal size As ArrowUIElement.ArrowSize) As Image
            Dim index As CachedBitmapIndex

            Select Case size
                Case ArrowUIElement.ArrowSize.Medium
                    Select Case orientation
                        Case ArrowUIElement.ArrowOrientation.Down
                            index = CachedBitmapIndex.ArrowDownMedium
                        Case ArrowUIElement.ArrowOrientation.Up
                            index = CachedBitmapIndex.ArrowUpMedium
                        Case ArrowUIElement.ArrowOrientation.Left
                            index = CachedBitmapIndex.ArrowLeftMedium
                        Case Else
                            index = CachedBitmapIndex.ArrowRightMedium
                    End Select
                Case ArrowUIElement.ArrowSize.ExtraLarge
                    Select Case orientation
                        Case ArrowUIElement.ArrowOrientation.Down
                            index = CachedBitmapIndex.ArrowDownExtraLarge
                        Case ArrowUIElement.ArrowOrientation.Up
                            index = CachedBitmapIndex.ArrowUpExtraLarge
                        Case ArrowUIElement.ArrowOrientation.Left
                            index = CachedBitmapIndex.ArrowLeftExtraLarge
                        Case Else
                            index = CachedBitmapIndex.ArrowRightExtraLarge
                    End Select
                Case ArrowUIElement.ArrowSize.Large
                    Select Case orientation
                        Case ArrowUIElement.ArrowOrientation.Down
                            index = CachedBitmapIndex.ArrowDownLarge
                        Case ArrowUIElement.ArrowOrientation.Up
                            index = CachedBitmapIndex.ArrowUpLarge
                        Case ArrowUIElement.ArrowOrientation.Left
                            index = CachedBitmapIndex.ArrowLeftLarge
                        Case Else
                            index = CachedBitmapIndex.ArrowRightLarge
                    End Select
                Case Else
                    Select Case orientation
                        Case ArrowUIElement.ArrowOrientation.Down
                            index = CachedBitmapIndex.ArrowDownSmall
                        Case ArrowUIElement.ArrowOrientation.Up
                            index = CachedBitmapIndex.ArrowUpSmall
                        Case ArrowUIElement.ArrowOrientation.Left
                            index = CachedBitmapIndex.ArrowLeftSmall
                        Case Else
                            index = CachedBitmapIndex.ArrowRightSmall
                    End Select
            End Select

            Return Me.GetCachedBitmap(index)
        End Function 'GetArrowBitmap

        Friend Function GetDefaultButtonBitmap() As Image
            Return Me.GetCachedBitmap(CachedBitmapIndex.DefaultButtonImage)
        End Function 'GetDefaultButtonBitmap

        Friend Function GetDefaultPopupColorPickerBitmap() As Image
            Return Me.GetCachedBitmap(CachedBitmapIndex.DefaultPopupColorPicker)
        End Function 'GetDefaultPopupColorPickerBitmap

        Friend Function GetDefaultVerticalTextboxToolBitmap() As Image
            Return Me.GetCachedBitmap(CachedBitmapIndex.DefaultVerticalTextboxToolImage)
        End Function 'GetDefaultVerticalTextboxToolBitmap

        ''' <summary>
        ''' The message IDs fall in two ranges, 160 to 169 and 512 to 521. Each button owns three
        ''' consecutive IDs in each range, and 160 and 512 carry no button. Any other ID is reported
        ''' as the left button.
        ''' </summary>
        Friend Function GetMouseButtonFromMouseMessage(ByVal messageID As Integer) As MouseButtons
            Select Case messageID
                Case 161, 162, 163, 513, 514, 515
                    Return MouseButtons.Left
                Case 167, 168, 169, 519, 520, 521
                    Return MouseButtons.Middle
                Case 164, 165, 166, 516, 517, 518
                    Return MouseButtons.Right
                Case 160, 512
                    Return MouseButtons.None
                Case Else
                    Return MouseButtons.Left
            End Select
        End Function 'GetMouseButtonFromMouseMessage

        ''' <summary>
        ''' Within each button's triple of IDs, the first is down and the second is up. The third
        ''' counts as a double click only when HookCode is 0; otherwise it is treated as up. 160 and
        ''' 512 are moves, and an unknown ID defaults to MouseDown.
        ''' </summary>
        Friend Function GetMouseActionFromMouseMessage(ByVal e As UltraToolbarsManager.MouseHookEventArgs) As UltraToolbarsManager.MouseAction
            Select Case e.MessageId
                Case 161, 164, 167, 513, 516, 519
                    Return MouseAction.MouseDown
                Case 162, 165, 168, 514, 517, 520
                    Return MouseAction.MouseUp
                Case 160, 512
                    Return MouseAction.MouseMove
                Case 163, 166, 169, 515, 518, 521
                    If e.HookCode = 0 Then
                        Return MouseAction.MouseDoubleClick
                    End If

                    Return MouseAction.MouseUp
                Case Else
                    Return MouseAction.MouseDown
            End Select
        End Function 'GetMouseActionFromMouseMessage

        ''' <summary>
        ''' Reports focus only while the form is active. It checks, in order: an active tool's
        ''' editor in edit mode, an active item in the open toolbar-list menu, and an active item in
        ''' the current popup's menu. Only after those, and only when some toolbar holds capture,
        ''' does a focused active tool count.
        ''' </summary>
        Friend Function HasFocusedAccessibleObject() As Boolean
            If Not Me.IsFormActive Then
                Return False
            End If

            Dim currentTool As ToolBase = Me.ActiveTool

            If currentTool IsNot Nothing AndAlso currentTool.Editor IsNot Nothing AndAlso currentTool.Editor.IsInEditMode Then
                Return True
            End If

            Dim activeMenuItem As MenuItemBase

            If Me.ToolbarListMenuAgent IsNot Nothing AndAlso Me.ToolbarListMenuAgent.IsOpen Then
                activeMenuItem = Me.ToolbarListMenuAgent.ActiveMenuItem

                If activeMenuItem IsNot Nothing Then
                    Return True
                End If
            End If

            Dim popupControl As PopupControlBase = Me.CurrentPopupControl

            If popupControl IsNot Nothing Then
                Dim menuAgent As MenuAgentBase = popupControl.MenuAgent

                If menuAgent IsNot Nothing Then
                    Dim menuItem As MenuItemBase = menuAgent.ActiveMenuItem

                    If menuItem IsNot Nothing Then
                        Return True
                    End If
                End If
            End If

            If Me.ToolbarWithCapture Is Nothing Then
                Return False
            End If

            ' ActiveTool is read again because the earlier value was only used to check the
            ' editor.
            currentTool = Me.ActiveTool

            If currentTool IsNot Nothing AndAlso currentTool.HasFocus Then
                Return True
            End If

            Return False
        End Function 'HasFocusedAccessibleObject

#End Region ' Internal

#End Region '   Methods

    End Class	'UltraToolbarsManager

End Namespace
