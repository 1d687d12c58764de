' Resolves appearance values for the toolbar manager's dock areas, toolbars, popup menus, menu
' items, check marks and side strips, and also holds drag-insertion bookkeeping and some
' verification helpers. Each Resolve method takes an AppearanceData and a requestedProps bit mask
' by reference. It merges appearance objects from the most specific owner (tool, toolbar, task
' pane) out to the manager's own settings. It then fills any property that is still requested and
' unset with a style-dependent default, and clears that bit so later stages and callers see only
' what is still unresolved. The resolvers chain: a floating dock area goes to
' ResolveToolbarAppearance, docked ones end in ResolveAppearance, and floating popup toolbars and
' popup items both go through ResolvePopupAppearance.
#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Security.Permissions

Imports Infragistics.Shared
Imports Infragistics.Win

#End Region

Namespace Infragistics.Win.UltraWinToolbars

    Partial Public Class UltraToolbarsManager
        Inherits UltraComponentControlManagerBase
        Implements IUltraLicensedComponent
        Implements System.ComponentModel.ISupportInitialize
        Implements IToolsCollectionOwner
        Implements System.ComponentModel.IExtenderProvider
        Implements IMessageFilter

        Implements IImageListProvider
        Implements IPopupItemProvider


#Region "Private Members"

        ''' <summary>
        ''' Component container that VerifyNotAlreadyManaged searches for other toolbar managers;
        ''' when it is Nothing, that search is skipped and only the designer host's container is
        ''' checked.
        ''' </summary>
        Private container As IContainer
        ' Use to support suspending and resuming redraw
        '

#End Region

#Region "ToolDragPointInfo"

        ''' <summary>
        ''' Records the latest drag state in ToolDragPointInfo and repaints only where the insertion
        ''' indicator can have moved. The old target and far-end flag are captured before the fields
        ''' are overwritten, because the comparisons below need both the before and after values. A
        ''' change to DragPoint, VToolUnderDragPoint or the two Is flags alone causes no
        ''' invalidation here, so moving within the same tool on the same side repaints nothing.
        ''' </summary>
        Private Sub UpdateToolDragPointInfo(ByVal dragPoint As Point, ByVal vtoolUnderPoint As VirtualTool, ByVal vtoolContainingInsertionPoint As VirtualTool, ByVal drawInsertionPointAtFarEnd As Boolean, ByVal isOverToolBeingDragged As Boolean, ByVal isOverNoDropZone As Boolean)
            Dim oldVToolContainingInsertionPoint As VirtualTool = Me.ToolDragPointInfo.VToolContainingInsertionPoint
            Dim oldDrawInsertionPointAtFarEnd As Boolean = Me.ToolDragPointInfo.DrawInsertionPointAtFarEnd

            Me.ToolDragPointInfo.DragPoint = dragPoint
            Me.ToolDragPointInfo.VToolUnderDragPoint = vtoolUnderPoint
            Me.ToolDragPointInfo.VToolContainingInsertionPoint = vtoolContainingInsertionPoint
            Me.ToolDragPointInfo.DrawInsertionPointAtFarEnd = drawInsertionPointAtFarEnd
            Me.ToolDragPointInfo.IsOverToolBeingDragged = isOverToolBeingDragged
            Me.ToolDragPointInfo.IsOverNoDropZone = isOverNoDropZone

            ' When the insertion target changed, the element that showed the indicator and the one
            ' that will show it both need a repaint. Either may be Nothing or have no UIElement,
            ' and is then skipped. The parent element is invalidated rather than the tool's own
            ' element.
            If Not Me.ToolDragPointInfo.VToolContainingInsertionPoint Is oldVToolContainingInsertionPoint Then
                ' invalidate the new and old vtools
                If Not oldVToolContainingInsertionPoint Is Nothing Then
                    If Not oldVToolContainingInsertionPoint.UIElement Is Nothing Then
                        ' invalidate some parent element
                        oldVToolContainingInsertionPoint.UIElement.Parent.Invalidate()
                    End If
                End If

                If Not Me.ToolDragPointInfo.VToolContainingInsertionPoint Is Nothing Then
                    If Not Me.ToolDragPointInfo.VToolContainingInsertionPoint.UIElement Is Nothing Then
                        ' invalidate some parent element
                        Me.ToolDragPointInfo.VToolContainingInsertionPoint.UIElement.Parent.Invalidate()
                    End If
                End If
            Else
                ' invalidate if the drawInsertionPointAtFarEnd property is different from
                ' the previous operation
                If Me.ToolDragPointInfo.DrawInsertionPointAtFarEnd <> oldDrawInsertionPointAtFarEnd Then

                    ' The target is unchanged, so only a switch between near and far end (for
                    ' example False to True) needs a repaint of that target's parent.
                    If Not Me.ToolDragPointInfo.VToolContainingInsertionPoint Is Nothing Then
                        If Not Me.ToolDragPointInfo.VToolContainingInsertionPoint.UIElement Is Nothing Then
                            ' invalidate some parent element
                            Me.ToolDragPointInfo.VToolContainingInsertionPoint.UIElement.Parent.Invalidate()
                        End If
                    End If
                End If
            End If

        End Sub
#End Region

        ''' <summary>
        ''' Throws NotSupportedException if another UltraToolbarsManager already has
        ''' DockWithinContainer set to containerControl. It searches two sources in order: the
        ''' container field, then the designer host's container, but only if the first search found
        ''' nothing. It returns normally when neither source is available or no other manager
        ''' matches.
        ''' </summary>
        Private Sub VerifyNotAlreadyManaged(ByVal containerControl As Control)
            Dim foundManagingUltratoolbarsManager As Boolean = False

            If Not container Is Nothing Then
                Dim comp As IComponent

                For Each comp In container.Components
                    Dim utbManager As UltraToolbarsManager = TryCast(comp, UltraToolbarsManager)


                    ' The identity comparison with Me skips this manager, so assigning the same
                    ' container to the same manager again does not throw.
                    If Not utbManager Is Nothing AndAlso Not utbManager Is Me Then

                        If utbManager.DockWithinContainer Is containerControl Then

                            foundManagingUltratoolbarsManager = True
                            Exit For
                        End If
                    End If
                Next comp
            End If

            ' This step is reached only when the first search found nothing. With no DesignerHost
            ' it does nothing.
            If Not foundManagingUltratoolbarsManager Then

                Dim host As IDesignerHost
                host = Me.DesignerHost

                If Not host Is Nothing Then
                    Dim i As Int32
                    For i = 0 To host.Container.Components.Count - 1

                        Dim utbManager As UltraToolbarsManager = TryCast(host.Container.Components(i), UltraToolbarsManager)

                        If Not utbManager Is Nothing AndAlso Not utbManager Is Me Then
                            If utbManager.DockWithinContainer Is containerControl Then
                                foundManagingUltratoolbarsManager = True
                                Exit For
                            End If
                        End If
                    Next i
                End If
            End If

            ' The message text comes from the localized resource table through SR.GetString.
            If foundManagingUltratoolbarsManager Then
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_110"))
            End If

        End Sub

#Region "LastActiveTaskPane"

        ''' <summary>
        ''' Leaves LastActiveTaskPane unchanged while IsTaskPaneToolbarActive still reports it
        ''' active. Otherwise it scans Toolbars in collection order and adopts the first
        ''' UltraTaskPaneToolbar whose content control had Enter invoked and whose form
        ''' IsToolbarFormActiveHelper reports active. If no toolbar qualifies, LastActiveTaskPane
        ''' keeps its old value.
        ''' </summary>
        Private Sub VerifyActiveTaskPaneToolbar()
            If Me.IsTaskPaneToolbarActive(Me.LastActiveTaskPane) Then
                Return
            End If

            For Each toolbar As UltraToolbar In Me.Toolbars
                ' Toolbars that are not task pane toolbars give Nothing from TryCast and are
                ' skipped.
                Dim taskPaneToolbar As UltraTaskPaneToolbar = TryCast(toolbar, UltraTaskPaneToolbar)
                If Not taskPaneToolbar Is Nothing Then

                    If taskPaneToolbar.WasEnterInvokedForContentControl AndAlso Me.IsToolbarFormActiveHelper(taskPaneToolbar) Then
                        Me.LastActiveTaskPane = taskPaneToolbar
                        Return
                    End If
                End If
            Next toolbar
        End Sub
#End Region

        ''' <summary>
        ''' Acts only while setRedrawPending is True. Redraw is switched back on through
        ''' SetRedraw(True). If the active MDI child manager's form is maximized, that form's layout
        ''' is also resumed.
        ''' </summary>
        Private Sub VerifyRedrawOn()

            If Me.setRedrawPending Then
                Me.SetRedraw(True)

                If Not Me.ActiveMdiChildManager Is Nothing Then
                    Dim ownerForm As Form = Me.ActiveMdiChildManager.FindForm()

                    If Not ownerForm Is Nothing AndAlso _
                        ownerForm.WindowState = FormWindowState.Maximized Then
                        ' ResumeLayout(True) performs any pending layout at once instead of
                        ' waiting for the next layout request.
                        ownerForm.ResumeLayout(True)
                    End If

                End If

            End If

        End Sub

        ''' <summary>
        ''' Returns the native window handle under a screen point. If anything in the Try throws,
        ''' including a security exception from the assert, it returns IntPtr.Zero instead.
        ''' </summary>
        Private Function WindowFromPoint(ByVal screenPoint As Point) As IntPtr
            Try
                ' Asserting UnmanagedCode lets the native call proceed even when callers higher on
                ' the stack lack that permission. RevertAssert ends the assert on the normal path
                ' before the handle is returned.
                Dim perm0 As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
                perm0.Assert()
                Dim result As IntPtr = NativeWindowMethods.WindowFromPointApi(screenPoint)
                SecurityPermission.RevertAssert()
                Return result
            Catch
                Return IntPtr.Zero
            End Try
        End Function

#Region "Resolve Appearance"

        ''' <summary>
        ''' Manager-level fallback, called at the end of ResolveDockAreaAppearance. The manager's
        ''' Appearance is merged first. Only BackColor and ForeColor then receive defaults
        ''' (DefaultBackColor and DefaultForeColor). Any other requested bits, such as BorderColor
        ''' or the alignments, stay in requestedProps for the caller.
        ''' </summary>
        Public Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' do defaults

            If Me.HasAppearance Then
                Me.Appearance.MergeData(appearance, requestedProps)
            End If

            ' The pattern used throughout: a default is written only if the bit is requested and
            ' no earlier layer set the property, and the bit is then cleared so later stages skip
            ' it. For example, if BackColor is already set and ForeColor is not, only ForeColor
            ' gets DefaultForeColor and has its bit cleared.
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                appearance.BackColor = Me.DefaultBackColor
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appearance.ForeColor = Me.DefaultForeColor
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If

        End Sub

        ''' <summary>
        ''' Resolves a dock area's background for a docked position. Floating is handed entirely to
        ''' ResolveToolbarAppearance with no toolbar. Docked positions are layered in this order:
        ''' the vertical dock-area appearance (Left and Right only), the general dock-area
        ''' appearance, MSColors gradient defaults, then ResolveAppearance.
        ''' </summary>
        Public Sub ResolveDockAreaAppearance(ByVal dockedPosition As DockedPosition, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            If dockedPosition = DockedPosition.Floating Then
                ' With toolbar Nothing, ResolveToolbarAppearance treats the bar as a standard bar
                ' that is not a main menu bar. With MSColors present, that gives BackColor
                ' ToolbarGradientLight, BackColor2 ToolbarGradientDark, GradientStyle.Vertical and
                ' GradientAlignment.Element.
                Me.ResolveToolbarAppearance(Nothing, appearance, requestedProps)
                Return
            End If

            ' Only Left and Right get the vertical appearance, and it is merged before the general
            ' DockAreaAppearance. Top and Bottom fall straight through to the general one.
            Select Case dockedPosition
                Case DockedPosition.Left, DockedPosition.Right
                    If Me.HasDockAreaVerticalAppearance Then
                        Me.DockAreaVerticalAppearance.MergeData(appearance, requestedProps)
                    End If
                    Exit Select
            End Select

            If Me.HasDockAreaAppearance Then
                Me.DockAreaAppearance.MergeData(appearance, requestedProps)
            End If

            ' The four gradient defaults apply only when MSColors is not Nothing. Without it,
            ' BackColor falls to ResolveAppearance and DefaultBackColor, while BackColor2,
            ' gradient style and alignment stay requested. With it, a docked area with nothing set
            ' gets a horizontal gradient from DockAreaGradientDark to DockAreaGradientLight using
            ' GradientAlignment.Form.
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) AndAlso _
                Not Me.MSColors Is Nothing Then
                appearance.BackColor = Me.MSColors.DockAreaGradientDark
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If (requestedProps And AppearancePropFlags.BackColor2) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2) AndAlso _
                Not Me.MSColors Is Nothing Then
                appearance.BackColor2 = Me.MSColors.DockAreaGradientLight
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
            End If

            If (requestedProps And AppearancePropFlags.BackGradientStyle) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) AndAlso _
                Not Me.MSColors Is Nothing Then
                appearance.BackGradientStyle = GradientStyle.Horizontal
                requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
            End If

            If (requestedProps And AppearancePropFlags.BackGradientAlignment) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientAlignment) AndAlso _
                Not Me.MSColors Is Nothing Then
                appearance.BackGradientAlignment = GradientAlignment.Form
                requestedProps = requestedProps And Not AppearancePropFlags.BackGradientAlignment
            End If

            ' after all else is done were going to call ResolveAppearance
            ' to resolve to the defaults.
            Me.ResolveAppearance(appearance, requestedProps)

        End Sub

        ''' <summary>
        ''' Resolves the box behind a menu item's check mark. Hot-track appearances (the tool's
        ''' first, then MenuSettings') are merged only when drawAsActive is True and Style is not
        ''' Office2000. The tool's PressedAppearance is merged in every case; the manager has no
        ''' pressed layer here. Style defaults follow.
        ''' </summary>
        Public Sub ResolveMenuItemCheckMarkAppearance(ByVal popupMenuTool As PopupMenuTool, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal drawAsActive As Boolean)

            Dim menuToolSettings As MenuSettings = Nothing

            ' popupMenuTool may be Nothing. menuToolSettings then stays Nothing, every tool-level
            ' layer is skipped, and only the manager's hot-track appearance and the defaults
            ' apply.
            If Not popupMenuTool Is Nothing Then
                menuToolSettings = popupMenuTool.Settings
            End If

            If drawAsActive AndAlso Me.Style <> ToolbarStyle.Office2000 Then
                If Not menuToolSettings Is Nothing Then
                    If menuToolSettings.HasHotTrackAppearance Then
                        menuToolSettings.HotTrackAppearance.MergeData(appearance, requestedProps)
                    End If
                End If

                If Me.MenuSettings.HasHotTrackAppearance Then
                    Me.MenuSettings.HotTrackAppearance.MergeData(appearance, requestedProps)
                End If
            End If

            If Not menuToolSettings Is Nothing Then
                If menuToolSettings.HasPressedAppearance Then
                    menuToolSettings.PressedAppearance.MergeData(appearance, requestedProps)
                End If
            End If

            ' These defaults test only whether the bit is still in requestedProps, not
            ' HasPropertyBeenSet as most other resolvers do.
            If Me.IsXpOr2003OrVS2005Style Then
                If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                    ' Under ToolbarStyle.OfficeXP the colors come from XPItemColor; the other
                    ' styles in this branch read MSColors. An active item uses the mouse-over or
                    ' checkmark-highlight color; an inactive one uses the pressed-state or
                    ' checkmark color.
                    If Me.Style = ToolbarStyle.OfficeXP Then
                        If drawAsActive Then
                            appearance.BackColor = XPItemColor.HighlightMouseOver
                        Else
                            appearance.BackColor = XPItemColor.HighlightStateToolPressed
                        End If
                    Else
                        If drawAsActive Then
                            appearance.BackColor = Me.MSColors.MenuItemCheckmarkHighlight
                        Else
                            appearance.BackColor = Me.MSColors.MenuItemCheckmark
                        End If
                    End If

                    requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                End If

                If (requestedProps And AppearancePropFlags.BackGradientStyle) <> 0 Then
                    appearance.BackGradientStyle = GradientStyle.None
                    requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                End If

                If (requestedProps And AppearancePropFlags.BorderColor) <> 0 Then
                    If Me.Style = ToolbarStyle.OfficeXP Then
                        appearance.BorderColor = XPItemColor.HighlightBorder
                    Else
                        appearance.BorderColor = Me.MSColors.ToolBorder
                    End If

                    requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
                End If

            Else         ' if its an older style       
                ' For the remaining styles, the check box background is SystemColors.Control, with
                ' a matching BorderColor3DBase and no gradient.
                If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                    appearance.BackColor = SystemColors.Control
                    requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                End If

                If (requestedProps And AppearancePropFlags.BorderColor3DBase) <> 0 Then
                    appearance.BorderColor3DBase = SystemColors.Control
                    requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
                End If

                If (requestedProps And AppearancePropFlags.BackGradientStyle) <> 0 Then
                    appearance.BackGradientStyle = GradientStyle.None
                    requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                End If

                ' Only an inactive check mark gets BackColor2 White and a Percent50 hatch. When
                ' active, those two bits stay requested for the caller.
                If Not drawAsActive Then
                    If (requestedProps And AppearancePropFlags.BackColor2) <> 0 Then
                        appearance.BackColor2 = Color.White
                        requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
                    End If

                    If (requestedProps And AppearancePropFlags.BackHatchStyle) <> 0 Then
                        appearance.BackHatchStyle = BackHatchStyle.Percent50
                        requestedProps = requestedProps And Not AppearancePropFlags.BackHatchStyle
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Resolves a dropped-down popup's background, text color, border and alignments. A popup
        ''' control container tool, found through UnderlyingTool, contributes its PopupAppearance;
        ''' otherwise a PopupMenuTool contributes Settings.Appearance. MenuSettings.Appearance
        ''' follows, then the defaults. popupTool may be Nothing, as when a floating popup toolbar
        ''' has RootToolbars but no TearawayToolOwner; then only the manager layer and the defaults
        ''' apply.
        ''' </summary>
        Public Sub ResolvePopupAppearance(ByVal popupTool As ToolBase, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' if the tool is in the ctrl container usee the ctrl container
            ' popup settings. otherwise check the menu options
            If Not popupTool Is Nothing Then
                Dim popupContainerTool As PopupControlContainerToolBase = TryCast(popupTool.UnderlyingTool, PopupControlContainerToolBase)
                If Not popupContainerTool Is Nothing Then
                    If popupContainerTool.HasPopupAppearance Then
                        popupContainerTool.PopupAppearance.MergeData(appearance, requestedProps)
                    End If
                Else
                    ' The menu cast is done on popupTool itself, not on UnderlyingTool as in the
                    ' container check above.
                    Dim menuTool As PopupMenuTool = TryCast(popupTool, PopupMenuTool)
                    If (Not menuTool Is Nothing) AndAlso (menuTool.Settings.HasAppearance) Then
                        menuTool.Settings.Appearance.MergeData(appearance, requestedProps)
                    End If
                End If
            End If

            If Me.MenuSettings.HasAppearance Then
                Me.MenuSettings.Appearance.MergeData(appearance, requestedProps)
            End If

            ' BackColor default by style: OfficeXP uses XPItemColor.MenuDroppedBackColor. Other
            ' styles with a color table use MSColors.MenuDroppedBackColor. With no color table it
            ' is SystemColors.Control.
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                If Me.Style = ToolbarStyle.OfficeXP Then
                    appearance.BackColor = Infragistics.Shared.XPItemColor.MenuDroppedBackColor
                ElseIf Not Me.MSColors Is Nothing Then
                    appearance.BackColor = Me.MSColors.MenuDroppedBackColor
                Else
                    appearance.BackColor = SystemColors.Control
                End If
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appearance.ForeColor = SystemColors.MenuText
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If

            ' BorderColor follows the same three-way choice. Its last resort is DefaultForeColor,
            ' so without a color table the border matches the default text color.
            If (requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                If Me.Style = ToolbarStyle.OfficeXP Then
                    appearance.BorderColor = XPItemColor.MenuDroppedBorder
                ElseIf Not Me.MSColors Is Nothing Then
                    appearance.BorderColor = Me.MSColors.PopupMenuBorder
                Else
                    appearance.BorderColor = Me.DefaultForeColor
                End If
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If

            ' Alignment defaults: images centered horizontally, text left aligned, both vertically
            ' in the middle.
            If (requestedProps And AppearancePropFlags.ImageHAlign) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) Then
                appearance.ImageHAlign = HAlign.Center
                requestedProps = requestedProps And Not AppearancePropFlags.ImageHAlign
            End If

            If (requestedProps And AppearancePropFlags.ImageVAlign) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign) Then
                appearance.ImageVAlign = VAlign.Middle
                requestedProps = requestedProps And Not AppearancePropFlags.ImageVAlign
            End If

            If (requestedProps And AppearancePropFlags.TextHAlign) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
                appearance.TextHAlign = HAlign.Left
                requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
            End If

            If (requestedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                appearance.TextVAlign = VAlign.Middle
                requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
            End If

        End Sub

        ''' <summary>
        ''' Resolves an item inside a popup menu, in this order: hot-track layers and highlight
        ''' defaults when drawAsActive, then the tool's and the manager's ToolAppearance, then all
        ''' of ResolvePopupAppearance, then the popup defaults once more for anything still
        ''' requested. A popupTool that is not a PopupMenuTool, or is Nothing, adds no tool layer
        ''' but is still passed to ResolvePopupAppearance.
        ''' </summary>
        Public Sub ResolvePopupItemAppearance(ByVal popupTool As PopupToolBase, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal drawAsActive As Boolean)

            Dim menuTool As PopupMenuTool = Nothing

            If Not popupTool Is Nothing Then
                menuTool = TryCast(popupTool, PopupMenuTool)
            End If

            ' Active items are resolved before the ToolAppearance layers, so the hot-track
            ' appearance and highlight defaults are applied ahead of the normal item appearance.
            If drawAsActive Then
                If Not menuTool Is Nothing Then
                    If menuTool.Settings.HasHotTrackAppearance Then
                        menuTool.Settings.HotTrackAppearance.MergeData(appearance, requestedProps)
                    End If
                End If
                If Me.MenuSettings.HasHotTrackAppearance Then
                    Me.MenuSettings.HotTrackAppearance.MergeData(appearance, requestedProps)
                End If

                ' When IsXpOr2003OrVS2005Style is True, ForeColor is not defaulted here and is
                ' left to later stages, where SystemColors.MenuText is the fallback. BorderColor
                ' is XPItemColor.HighlightBorder for every style in this branch, while BackColor
                ' switches between XPItemColor and MSColors.
                If Me.IsXpOr2003OrVS2005Style Then

                    ' we should be setting the appropriate fore and back color ourselves here 
                    ' to match native xp

                    If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                        If Me.Style = ToolbarStyle.OfficeXP Then
                            appearance.BackColor = XPItemColor.HighlightMouseOver
                        Else
                            appearance.BackColor = Me.MSColors.HighlightPopupMenuItem
                        End If
                        requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                    End If

                    If (requestedProps And AppearancePropFlags.BackGradientStyle) <> 0 Then
                        appearance.BackGradientStyle = GradientStyle.None
                        requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                    End If

                    If (requestedProps And AppearancePropFlags.BorderColor) <> 0 Then
                        appearance.BorderColor = XPItemColor.HighlightBorder
                        requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
                    End If

                Else ' use window colors if this is older style 

                    ' The other styles use the system selection colors, Highlight and
                    ' HighlightText, for an active item.
                    If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                        appearance.BackColor = SystemColors.Highlight
                        requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                    End If

                    If (requestedProps And AppearancePropFlags.ForeColor) <> 0 Then
                        appearance.ForeColor = SystemColors.HighlightText
                        requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
                    End If

                    If (requestedProps And AppearancePropFlags.BackGradientStyle) <> 0 Then
                        appearance.BackGradientStyle = GradientStyle.None
                        requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                    End If

                End If
            End If

            ' The tool's own Tools appearance is used before the manager's.
            If Not menuTool Is Nothing Then
                If menuTool.Settings.HasToolAppearance Then
                    menuTool.Settings.ToolAppearance.MergeData(appearance, requestedProps)
                End If
            End If

            If Me.MenuSettings.HasToolAppearance Then
                Me.MenuSettings.ToolAppearance.MergeData(appearance, requestedProps)
            End If

            ' Stops once every requested bit is resolved. The check after ResolvePopupAppearance
            ' does the same before the defaults below run.
            If requestedProps = 0 Then Return

            ' The popup's own layers and defaults come after the item layers, so item-level values
            ' are consulted first.
            ResolvePopupAppearance(popupTool, appearance, requestedProps)

            If requestedProps = 0 Then Return

            ' other wise are going to resolve towards the defaults.
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                ' These defaults make the same choices as ResolvePopupAppearance, for example
                ' XPItemColor.MenuDroppedBackColor and XPItemColor.MenuDroppedBorder under
                ' OfficeXP. They act only on bits that are still requested and unset.
                If Me.Style = ToolbarStyle.OfficeXP Then
                    appearance.BackColor = Infragistics.Shared.XPItemColor.MenuDroppedBackColor
                ElseIf Not Me.MSColors Is Nothing Then
                    appearance.BackColor = Me.MSColors.MenuDroppedBackColor
                Else
                    appearance.BackColor = SystemColors.Control
                End If
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appearance.ForeColor = SystemColors.MenuText
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If

            If (requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                If Me.Style = ToolbarStyle.OfficeXP Then
                    appearance.BorderColor = XPItemColor.MenuDroppedBorder
                ElseIf Not Me.MSColors Is Nothing Then
                    appearance.BorderColor = Me.MSColors.PopupMenuBorder
                Else
                    appearance.BorderColor = Me.DefaultForeColor
                End If
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If

            If (requestedProps And AppearancePropFlags.ImageHAlign) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) Then
                appearance.ImageHAlign = HAlign.Center
                requestedProps = requestedProps And Not AppearancePropFlags.ImageHAlign
            End If

            If (requestedProps And AppearancePropFlags.ImageVAlign) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign) Then
                appearance.ImageVAlign = VAlign.Middle
                requestedProps = requestedProps And Not AppearancePropFlags.ImageVAlign
            End If

            If (requestedProps And AppearancePropFlags.TextHAlign) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
                appearance.TextHAlign = HAlign.Left
                requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
            End If

            If (requestedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                appearance.TextVAlign = VAlign.Middle
                requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
            End If

        End Sub

        ''' <summary>
        ''' Resolves the side strip drawn along a popup menu. The menu's SideStripAppearance is
        ''' consulted before the manager's. System highlight colors and centered, bottom-anchored
        ''' alignments are then the defaults. Whatever is still requested is passed to the menu's
        ''' own ResolveAppearance.
        ''' </summary>
        Public Sub ResolveSideStripAppearance(ByVal popupMenu As PopupMenuTool, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' the associated tool takes precedence over the manager's settings.
            If Not popupMenu Is Nothing AndAlso popupMenu.Settings.HasSideStripAppearance Then
                popupMenu.Settings.SideStripAppearance.MergeData(appearance, requestedProps)
            End If

            If Me.MenuSettings.HasSideStripAppearance Then
                Me.MenuSettings.SideStripAppearance.MergeData(appearance, requestedProps)
            End If

            ' Defaults: back color SystemColors.Highlight and text HighlightText. Image and text
            ' are centered horizontally and placed at the bottom.
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                appearance.BackColor = SystemColors.Highlight
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appearance.ForeColor = SystemColors.HighlightText
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If

            If (requestedProps And AppearancePropFlags.ImageHAlign) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) Then
                appearance.ImageHAlign = HAlign.Center
                requestedProps = requestedProps And Not AppearancePropFlags.ImageHAlign
            End If

            If (requestedProps And AppearancePropFlags.ImageVAlign) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign) Then
                appearance.ImageVAlign = VAlign.Bottom
                requestedProps = requestedProps And Not AppearancePropFlags.ImageVAlign
            End If

            If (requestedProps And AppearancePropFlags.TextHAlign) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
                appearance.TextHAlign = HAlign.Center
                requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
            End If

            If (requestedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                appearance.TextVAlign = VAlign.Bottom
                requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
            End If

            ' Remaining bits, such as BorderColor, which has no default above, go to
            ' popupMenu.ResolveAppearance only when the menu is owned by a menu or a toolbar.
            ' Otherwise they stay requested for the caller.
            If requestedProps <> 0 Then
                If popupMenu.OwnerIsMenuInternal OrElse popupMenu.OwnerIsToolbarInternal Then
                    popupMenu.ResolveAppearance(appearance, requestedProps, False, False)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Resolves a toolbar's background and text color. toolbar may be Nothing, as from
        ''' ResolveDockAreaAppearance; it is then treated as a standard bar that is not a main menu
        ''' bar. Only ToolbarSettings.Appearance, the manager Appearance and the defaults apply in
        ''' that case. With a toolbar, layers run from the active task pane caption, through the
        ''' toolbar's floating or docked appearance and its Settings.Appearance, to the manager's
        ''' floating or docked appearance.
        ''' </summary>
        Public Sub ResolveToolbarAppearance(ByVal toolbar As UltraToolbar, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' These locals keep the default branches usable when toolbar is Nothing.
            Dim barType As ToolbarType = Infragistics.Win.UltraWinToolbars.ToolbarType.Standard
            Dim isMainMenuBar As Boolean = False

            If Not toolbar Is Nothing Then
                barType = toolbar.ToolbarType
                isMainMenuBar = toolbar.IsMainMenuBar
                ' Only a TaskPaneHeader of an active task pane toolbar gets the active caption
                ' layers. The underlying UltraTaskPaneToolbar control's ActiveCaptionAppearance
                ' comes first, then the tool's own, then the caption defaults.
                If barType = ToolbarType.TaskPaneHeader AndAlso Not toolbar.OwningTaskPaneToolbar Is Nothing AndAlso Me.IsTaskPaneToolbarActive(toolbar.OwningTaskPaneToolbar) Then

                    ' merge in the appearance of the UltraTaskPaneToolbar control associated with the UltraTaskPaneToolbarToolbarTool
                    If Not toolbar.OwningTaskPaneToolbar.UnderlyingTaskPaneToolbar Is Nothing Then
                        If toolbar.OwningTaskPaneToolbar.UnderlyingTaskPaneToolbar.HasActiveCaptionAppearance Then
                            toolbar.OwningTaskPaneToolbar.UnderlyingTaskPaneToolbar.ActiveCaptionAppearance.MergeData(appearance, requestedProps)
                        End If
                    End If

                    ' merge in the active caption an appearance of the toolbar tool
                    If toolbar.OwningTaskPaneToolbar.HasActiveCaptionAppearance Then
                        toolbar.OwningTaskPaneToolbar.ActiveCaptionAppearance.MergeData(appearance, requestedProps)
                    End If

                    Dim colorTable As MicrosoftColorTable = Me.MSColors

                    ' Under Office2000 no caption BackColor is supplied here. Under other styles
                    ' MSColors gives TaskPaneActiveCaptionLight. With no color table, only
                    ' OfficeXP supplies XPItemColor.HighlightMouseOver.
                    If Me.Style <> ToolbarStyle.Office2000 Then
                        If Me.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BackColor) Then
                            If Not colorTable Is Nothing Then
                                appearance.BackColor = colorTable.TaskPaneActiveCaptionLight
                            ElseIf Me.Style = ToolbarStyle.OfficeXP Then
                                appearance.BackColor = XPItemColor.HighlightMouseOver
                            End If

                            requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                        End If
                    End If

                    ' BackColor2 TaskPaneActiveCaptionDark and a vertical gradient are added only
                    ' with a color table, giving a light-to-dark vertical caption.
                    If Not colorTable Is Nothing Then
                        If Me.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BackColor2) Then
                            appearance.BackColor2 = colorTable.TaskPaneActiveCaptionDark
                            requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
                        End If

                        If Me.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BackGradientStyle) Then
                            appearance.BackGradientStyle = GradientStyle.Vertical
                            requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                        End If
                    End If
                End If

                ' A floating Popup toolbar with a tear-away owner or root toolbars resolves
                ' entirely through ResolvePopupAppearance. The Return skips every toolbar layer
                ' and default below. A floating popup toolbar with neither continues like any
                ' other floating toolbar.
                If toolbar.DockedPosition = DockedPosition.Floating Then

                    If barType = ToolbarType.Popup Then
                        If Not toolbar.TearawayToolOwner Is Nothing OrElse _
                            Not toolbar.RootToolbars Is Nothing Then
                            Me.ResolvePopupAppearance(toolbar.TearawayToolOwner, appearance, requestedProps)
                            ' the popup appearance resolves the color, so
                            ' don't try further resolution.
                            Return
                        End If
                    End If

                    ' Each call uses either the toolbar's FloatingAppearance (while floating) or
                    ' its DockedAppearance (otherwise), never both. Either one is merged before
                    ' the toolbar's general Settings.Appearance.
                    If toolbar.Settings.HasFloatingAppearance Then
                        toolbar.Settings.FloatingAppearance.MergeData(appearance, requestedProps)
                    End If
                Else
                    If toolbar.Settings.HasDockedAppearance Then
                        toolbar.Settings.DockedAppearance.MergeData(appearance, requestedProps)
                    End If

                End If

                If toolbar.Settings.HasAppearance Then
                    toolbar.Settings.Appearance.MergeData(appearance, requestedProps)
                End If

                ' The manager-level floating or docked appearance comes after the toolbar's own
                ' settings, so per-toolbar values are consulted first.
                If toolbar.DockedPosition = DockedPosition.Floating Then
                    ' if the floating appearance was not resolved
                    ' see if the manager level appearance holds it
                    If Me.ToolbarSettings.HasFloatingAppearance Then
                        Me.ToolbarSettings.FloatingAppearance.MergeData(appearance, requestedProps)
                    End If

                    ' check to see if our docked appearance follows
                Else
                    If Me.ToolbarSettings.HasDockedAppearance Then
                        Me.ToolbarSettings.DockedAppearance.MergeData(appearance, requestedProps)
                    End If
                End If
            End If ' If Not toolbar is Nothing Then

            If Me.ToolbarSettings.HasAppearance Then
                Me.ToolbarSettings.Appearance.MergeData(appearance, requestedProps)
            End If

            ' If toolbar settings Appearance property was set then that should get
            ' the first preference as the toolbar level setting should win over the 
            ' manager settings.
            '
            If Me.HasAppearance Then
                Me.Appearance.MergeData(appearance, requestedProps)
            End If

            ' now default.
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso _
                    Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                ' The BackColor default is chosen in this order. A Popup bar under
                ' IsXpOr2003OrVS2005Style gets the dropped menu color. Otherwise, with a color
                ' table, a main menu bar gets MainMenuBarGradientDark, a tear-away owned by a
                ' popup control container gets FloatingControlContainerToolbar, and any other bar
                ' gets ToolbarGradientLight. With no table, OfficeXP bars that are not main menu
                ' bars get LightenColor(DefaultBackColor), and everything else DefaultBackColor.
                If Me.IsXpOr2003OrVS2005Style AndAlso barType = ToolbarType.Popup Then
                    If Me.Style = ToolbarStyle.OfficeXP Then
                        appearance.BackColor = XPItemColor.MenuDroppedBackColor
                    Else
                        appearance.BackColor = Me.MSColors.MenuDroppedBackColor
                    End If
                ElseIf Not Me.MSColors Is Nothing Then
                    If isMainMenuBar Then
                        appearance.BackColor = Me.MSColors.MainMenuBarGradientDark
                    Else
                        If barType = ToolbarType.Tearaway AndAlso _
                            Not toolbar.TearawayToolOwner Is Nothing AndAlso _
                            TypeOf toolbar.TearawayToolOwner Is PopupControlContainerToolBase Then
                            appearance.BackColor = Me.MSColors.FloatingControlContainerToolbar
                        Else
                            appearance.BackColor = Me.MSColors.ToolbarGradientLight
                        End If
                    End If
                ElseIf Me.Style = ToolbarStyle.OfficeXP AndAlso Not isMainMenuBar Then
                    appearance.BackColor = LightenColor(Me.DefaultBackColor)
                Else
                    appearance.BackColor = Me.DefaultBackColor
                End If

                requestedProps = requestedProps And Not AppearancePropFlags.BackColor

                ' BorderColor3DBase is defaulted only inside this block, that is, only when
                ' BackColor was also defaulted here. If BackColor came from an appearance layer,
                ' BorderColor3DBase stays requested.
                If (requestedProps And AppearancePropFlags.BorderColor3DBase) <> 0 AndAlso _
                        Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) Then
                    appearance.BorderColor3DBase = Me.DefaultBackColor
                    requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
                End If
            End If

            ' The gradient defaults below are skipped for a tear-away owned by a popup control
            ' container, which gets a solid FloatingControlContainerToolbar back color instead.
            ' Example: a horizontal main menu bar with a color table and nothing set gets
            ' MainMenuBarGradientDark to MainMenuBarGradientLight, GradientStyle.Horizontal and
            ' GradientAlignment.Client. A vertical main menu bar leaves BackColor2, gradient style
            ' and alignment requested.
            If (requestedProps And AppearancePropFlags.BackColor2) <> 0 AndAlso _
                    Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2) AndAlso _
                    Not Me.MSColors Is Nothing Then
                ' OrElse short-circuits: when toolbar is Nothing, barType is Standard, so
                ' TearawayToolOwner is never read.
                If barType <> ToolbarType.Tearaway OrElse _
                    toolbar.TearawayToolOwner Is Nothing OrElse _
                    Not (TypeOf toolbar.TearawayToolOwner Is PopupControlContainerToolBase) Then
                    If isMainMenuBar Then
                        If Not toolbar.IsVertical Then
                            appearance.BackColor2 = Me.MSColors.MainMenuBarGradientLight
                            requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
                        End If
                    Else
                        appearance.BackColor2 = Me.MSColors.ToolbarGradientDark
                        requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
                    End If
                End If
            End If


            If (requestedProps And AppearancePropFlags.BackGradientStyle) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) AndAlso _
                Not Me.MSColors Is Nothing Then
                If barType <> ToolbarType.Tearaway OrElse _
                    toolbar.TearawayToolOwner Is Nothing OrElse _
                    Not (TypeOf toolbar.TearawayToolOwner Is PopupControlContainerToolBase) Then
                    If isMainMenuBar Then
                        If Not toolbar.IsVertical Then
                            appearance.BackGradientStyle = GradientStyle.Horizontal
                            requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                        End If
                    ElseIf Not toolbar Is Nothing AndAlso toolbar.IsVertical Then
                        appearance.BackGradientStyle = GradientStyle.Horizontal
                        requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                    Else
                        appearance.BackGradientStyle = GradientStyle.Vertical
                        requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                    End If
                End If
            End If

            If (requestedProps And AppearancePropFlags.BackGradientAlignment) <> 0 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientAlignment) AndAlso _
                Not Me.MSColors Is Nothing Then
                If barType <> ToolbarType.Tearaway OrElse _
                    toolbar.TearawayToolOwner Is Nothing OrElse _
                    Not (TypeOf toolbar.TearawayToolOwner Is PopupControlContainerToolBase) Then

                    ' Main menu bars align the gradient to Client and other bars to Element. A
                    ' vertical main menu bar leaves the bit requested.
                    If isMainMenuBar Then
                        If Not toolbar.IsVertical Then
                            appearance.BackGradientAlignment = GradientAlignment.Client
                            requestedProps = requestedProps And Not AppearancePropFlags.BackGradientAlignment
                        End If
                    Else
                        appearance.BackGradientAlignment = GradientAlignment.Element
                        requestedProps = requestedProps And Not AppearancePropFlags.BackGradientAlignment
                    End If
                End If
            End If

            ' ForeColor ends as DefaultForeColor whenever it is still requested and unset here,
            ' for any style or bar type that reaches this point.
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso _
                    Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appearance.ForeColor = Me.DefaultForeColor
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If

        End Sub

#End Region


    End Class

End Namespace
