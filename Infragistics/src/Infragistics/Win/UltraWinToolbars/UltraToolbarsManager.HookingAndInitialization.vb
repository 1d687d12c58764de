Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Security
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Infragistics.Win.UltraWinToolbars.Design

Namespace Infragistics.Win.UltraWinToolbars
    Partial Public Class UltraToolbarsManager
        Inherits UltraComponentControlManagerBase

#Region "Member Vars"






        Private m_activeMdiChildManager As UltraToolbarsManager

#End Region ' Member Vars

#Region "Hook Event"

        Private Sub HookComponentChangeService()
            If Me.hookedIntoComponentChangeService Then
                Return
            End If

            Dim changeService As IComponentChangeService = TryCast(Me.GetService(GetType(IComponentChangeService)), IComponentChangeService)
            If changeService IsNot Nothing Then
                Me.hookedIntoComponentChangeService = True
                AddHandler changeService.ComponentRemoving, AddressOf Me.OnComponentRemoving
                AddHandler changeService.ComponentRename, AddressOf Me.OnComponentRename
            End If
        End Sub

        ' Helper method that hooks the editor events without boxing the ValueChanged event.
        '
        Private Sub HookEditorEvents(ByVal editor As EmbeddableEditorBase)
            AddHandler editor.AfterEnterEditMode, AddressOf OnEditor_AfterEnterEditMode
            AddHandler editor.AfterExitEditMode, AddressOf OnEditor_AfterExitEditMode
            AddHandler editor.BeforeEnterEditMode, AddressOf OnEditor_BeforeEnterEditMode

            AddHandler editor.KeyDown, AddressOf OnEditor_KeyDown
            AddHandler editor.KeyPress, AddressOf OnEditor_KeyPress
            AddHandler editor.KeyUp, AddressOf OnEditor_KeyUp

            AddHandler editor.ValueChanged, AddressOf OnEditor_ValueChanged

            If editor.SupportsDropDown Then
                AddHandler DirectCast(editor, EditorWithText).BeforeDropDown, AddressOf OnEditor_BeforeDropDown
                AddHandler DirectCast(editor, EditorWithText).AfterDropDown, AddressOf OnEditor_AfterDropdown
                AddHandler DirectCast(editor, EditorWithText).AfterCloseUp, AddressOf OnEditor_AfterCloseup
                AddHandler DirectCast(editor, EditorWithText).SelectionChanged, AddressOf OnEditor_SelectionChanged
            End If

        End Sub

        Private Sub HookFormEvents()
            ' Don't hook the form events until we're initialized.
            If Me.initializing Then
                Return
            End If

            Dim container As ContainerControl
            container = Me.FindContainer()

            Me.UnhookFormEvents()

            Me.hookedContainerControl = container

            If container IsNot Nothing Then
                AddHandler container.Layout, AddressOf Me.OnFormLayout
                AddHandler container.Move, AddressOf Me.OnFormMove
                AddHandler container.Resize, AddressOf Me.OnFormResize
                AddHandler container.Paint, AddressOf Me.OnFormPaint
                AddHandler container.ParentChanged, AddressOf Me.OnFormParentChanged
            End If

            Dim form As Form = TryCast(container, Form)

            If form IsNot Nothing Then
                AddHandler form.Activated, AddressOf Me.OnFormActivated
                AddHandler form.Closed, AddressOf Me.OnFormClosed
                AddHandler form.Deactivate, AddressOf Me.OnFormDeactivate
                AddHandler form.MdiChildActivate, AddressOf Me.OnFormMdiChildActivated
                AddHandler form.MenuStart, AddressOf Me.OnFormMenuStart
                AddHandler form.SizeChanged, AddressOf Me.OnFormSizeChanged
                AddHandler form.LocationChanged, AddressOf Me.OnFormLocationChanged
                AddHandler form.Disposed, AddressOf Me.OnFormDisposed
                AddHandler form.Load, AddressOf Me.OnModalFormLoad

                ' Hook up into Mdi parent form's events so that we can dirty the ui
                ' when the mdi parent form is activated or deactivated in order to
                ' update the non-client area colors.
                '
                If form.MdiParent IsNot Nothing Then
                    Me.HookMdiParentEvents(form.MdiParent)
                End If

                Me.cachedFormWindowState = form.WindowState
            End If
        End Sub

        Private Sub HookActiveMdiChildEvents(ByVal activeMdiChild As Form)
            ' Unhook any event handlers we had for the previous MdiChild.
            '
            Me.UnhookActiveMdiChildEvents()

            If activeMdiChild IsNot Nothing Then
                AddHandler activeMdiChild.Resize, AddressOf Me.OnActiveMdiChildResize

                AddHandler activeMdiChild.Disposed, AddressOf Me.OnActiveMdiChildDisposed

                Me.hookedActiveMdiChild = activeMdiChild
            End If
        End Sub

        Private Sub HookEndInitForm(ByVal form As Form)
            Me.UnhookEndInitForm()

            Me.hookedEndInitForm = form

            If form IsNot Nothing Then
                AddHandler form.Load, AddressOf Me.OnFormLoad

                AddHandler form.MdiChildActivate, AddressOf Me.OnFormMdiChildActivated

                Me.HookMdiParentEvents(form.MdiParent)
            End If
        End Sub

        Private Sub HookEndInitUserControl(ByVal userControl As System.Windows.Forms.UserControl)
            Me.UnhookEndInitUserControl()

            Me.hookedUserControl = userControl

            If userControl IsNot Nothing Then
                AddHandler userControl.Load, AddressOf Me.OnFormLoad
            End If
        End Sub

        ' We need to detect when the Mdi parent form is activated or deactivated in order
        ' to redraw the colors on the non-client area accordingly.
        ' 
        Private Sub HookMdiParentEvents(ByVal mdiParent As Form)
            Me.UnhookMdiParentEvents()

            If mdiParent IsNot Nothing Then
                Me.hookedMdiParent = mdiParent

                AddHandler mdiParent.MdiChildActivate, AddressOf OnMdiParentFormActivationChanged
                AddHandler mdiParent.Activated, AddressOf OnMdiParentFormActivationChanged
                AddHandler mdiParent.Deactivate, AddressOf OnMdiParentFormActivationChanged
            End If
        End Sub

        Private Sub HookOwnedFormDeactivateEvent()
            If Me.IsFormActive Then
                Try
                    Dim permission As New UIPermission(UIPermissionWindow.SafeTopLevelWindows)
                    permission.Assert()

                    Dim activeForm As Form = Form.ActiveForm
                    If Not activeForm Is Nothing AndAlso Not activeForm Is Me.activeOwnedForm _
                        AndAlso Not activeForm Is Me.FindForm() Then
                        If Not Me.activeOwnedForm Is Nothing Then
                            RemoveHandler Me.activeOwnedForm.Deactivate, AddressOf Me.OnOwnedFormDeactivate
                        End If

                        Me.activeOwnedForm = activeForm

                        AddHandler activeOwnedForm.Deactivate, AddressOf Me.OnOwnedFormDeactivate
                    End If
                Catch ex As SecurityException
                End Try
            End If
        End Sub

#End Region ' Hook Event

        Private Sub HookupAllSubObjects()
            Dim popupTool As PopupMenuTool
            Dim stateButtonTool As StateButtonTool
            Dim optionSetIndex As Integer

            For Each tool As ToolBase In Me.Tools
                popupTool = TryCast(tool, PopupMenuTool)
                If popupTool IsNot Nothing Then
                    popupTool.HookupToolsSharedProps()
                End If

                tool.SharedProps.InternalSetRootTool(tool)

                stateButtonTool = TryCast(tool, StateButtonTool)
                If stateButtonTool IsNot Nothing Then
                    optionSetIndex = Me.OptionSets.IndexOf(stateButtonTool.OptionSetKey)
                    If optionSetIndex >= 0 AndAlso Not Me.OptionSets(optionSetIndex).Tools.Exists(stateButtonTool.Key) Then
                        Me.OptionSets(optionSetIndex).Tools.Add(stateButtonTool)
                    End If
                End If
            Next tool

            For Each toolbar As UltraToolbar In Me.Toolbars
                toolbar.HookupTools()
            Next toolbar
        End Sub

        Private Sub HookupDeserializedObjects()
            If Not Me.appearanceHolder Is Nothing Then
                Me.appearanceHolder.Collection = Me.Appearances
                AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not Me.dockAreaAppearanceHolder Is Nothing Then
                Me.dockAreaAppearanceHolder.Collection = Me.Appearances
                AddHandler Me.dockAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not Me.dockAreaVerticalAppearanceHolder Is Nothing Then
                Me.dockAreaVerticalAppearanceHolder.Collection = Me.Appearances
                AddHandler Me.dockAreaVerticalAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not Me.menuSettings Is Nothing Then
                Me.menuSettings.Initialize(Me)
            End If

            If Not Me.toolbarSettings Is Nothing Then
                Me.toolbarSettings.Initialize(Me)
            End If

            ' Initialize the merged tools after loading.
            '
            Dim mergedTool As ToolBase
            If Not Me._mergedTools Is Nothing Then
                Dim mergedPopupTool As PopupMenuTool
                For Each mergedTool In Me._mergedTools
                    mergedPopupTool = TryCast(mergedTool, PopupMenuTool)
                    If Not mergedPopupTool Is Nothing Then
                        mergedPopupTool.HookupToolsSharedProps()
                    End If

                    mergedTool.SharedProps.InternalSetRootTool(mergedTool)
                Next mergedTool
            End If

            Me.OptionSets.Initialize(Me)
            Me.Tools.Initialize(CType(Me, IToolsCollectionOwner))
            Me.MergedTools.Initialize(CType(Me, IToolsCollectionOwner))
            Me.Toolbars.Initialize(Me)

            Me.HookupAllSubObjects()

            If Not Me.ActiveMdiChildManager Is Nothing AndAlso Me.IsMdiMerged Then
                Me.MergeMdiChild(Me.ActiveMdiChildManager)
            End If

            Me.Toolbars.AddToolbarsToDockAreas()
        End Sub

#Region "Initialize"

        Private Sub Initialize()
            Try
                ' Listen to user preference changed events so we can determine whether to
                ' display shadows.
                Dim permission As New UIPermission(UIPermissionWindow.AllWindows)
                permission.Assert()

                Me.InitUserPreferenceChanged()
            Catch
            End Try
        End Sub

        Private Sub InitializeDockWithinContainer(ByVal newDockWithinContainer As Control)
            ' If the controls are the same then this method is being called when it should not be
            '
            If Me._dockWithinContainer Is newDockWithinContainer Then
                Return
            End If

            Me._dockWithinContainer = newDockWithinContainer

            ' Register the newly set container as a docking area parent because
            ' the toolbars can be docked inside that container.
            ' 
            UltraWinDock.DockingAreaManager.RegisterDockingAreaParent(Me._dockWithinContainer)

            Me.HookComponentChangeService()

            Me.HookFormEvents()

            ' Notify the designer so it can update the screen accordingly.
            '
            Dim host As IDesignerHost = Me.DesignerHost
            If Not host Is Nothing Then
                Dim designer As UltraToolbarsManagerDesigner = TryCast(host.GetDesigner(Me), UltraToolbarsManagerDesigner)
                If Not designer Is Nothing Then
                    designer.VerifyDesignModeState()
                End If
            End If
        End Sub

#End Region ' Initialize

        Private Sub InitializeDockAreaToolbars()

            Me.dockAreaToolbarsInitialized = True

            ' Show the toolbars in each of the docking areas.
            '
            Dim dockInd As Integer
            For dockInd = 0 To 5 - 1
                Me.AddToolbarsToDockArea(CType(dockInd, DockedPosition))
            Next dockInd

            For Each floatingWindow As FloatingToolbarWindowBase In Me.FloatingWindows
                If TypeOf floatingWindow.Toolbar Is UltraTaskPaneToolbar Then
                    ' The location of a task pane is set just before showing the
                    ' dock area, so force the reparenting.
                    '
                    floatingWindow.DockArea.ReparentContainedControls(True)
                End If
            Next floatingWindow
        End Sub

        Private Sub InitializeFrom(ByVal uts As UltraToolbarsStreamer)
            ' Unhook/hook the SubObjectPropChanged handler.
            '
            If Not Me._appearances Is Nothing Then
                RemoveHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Me._appearances = uts.appearances
            If Not uts.appearances Is Nothing Then
                Me._appearances.Initialize(Me)

                AddHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If (Not Me.appearanceHolder Is Nothing) Then
                RemoveHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Me.appearanceHolder = uts.appearanceHolder
            If (Not uts.appearanceHolder Is Nothing) Then
                AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If (Not Me.dockAreaAppearanceHolder Is Nothing) Then
                RemoveHandler Me.dockAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Me.dockAreaAppearanceHolder = uts.dockAreaAppearanceHolder
            If (Not uts.dockAreaAppearanceHolder Is Nothing) Then
                AddHandler Me.dockAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If (Not Me.dockAreaVerticalAppearanceHolder Is Nothing) Then
                RemoveHandler Me.dockAreaVerticalAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Me.dockAreaVerticalAppearanceHolder = uts.dockAreaVerticalAppearanceHolder
            If (Not uts.dockAreaVerticalAppearanceHolder Is Nothing) Then
                AddHandler Me.dockAreaVerticalAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            Me._alwaysShowFullMenus = uts.alwaysShowFullMenus
            Me._floatingToolbarFadeDelay = uts.floatingToolbarFadeDelay
            Me._imageTransparentColor = uts.imageTransparentColor
            Me._lockToolbars = uts.lockToolbars
            Me._mdiMergeable = uts.mdiMergeable
            Me._menuAnimationStyle = uts.menuAnimationStyle

            If Not Me.menuSettings Is Nothing Then
                RemoveHandler Me.menuSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Me._menuSettings = uts.menuSettings
            If Not (uts.menuSettings Is Nothing) Then
                AddHandler Me.menuSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not Me._mergedTools Is Nothing Then
                RemoveHandler Me._mergedTools.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Me._mergedTools = uts.mergedTools
            If Not (uts.mergedTools Is Nothing) Then
                AddHandler Me._mergedTools.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If (Not Me._optionSets Is Nothing) Then
                RemoveHandler Me._optionSets.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Me._optionSets = uts.optionSets
            If Not uts.optionSets Is Nothing Then
                AddHandler Me._optionSets.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            Me._rightAlignedMenus = uts.rightAlignedMenus
            Me._showFontNamesInFont = uts.showFontNamesInFont
            Me._showFullMenusDelay = uts.showFullMenusDelay
            Me._showMenuShadows = uts.showMenuShadows
            Me._showQuickCustomizeButton = uts.showQuickCustomizeButton
            Me._showShortcutsInToolTips = uts.showShortcutsInToolTips
            Me._showToolTips = uts.showToolTips
            Me._style = uts.style

            If Not Me._toolbars Is Nothing Then
                RemoveHandler Me._toolbars.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Me._toolbars = uts.toolbars
            If Not uts.toolbars Is Nothing Then
                AddHandler Me._toolbars.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not Me._tools Is Nothing Then
                RemoveHandler Me._tools.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Me._tools = uts.tools
            If Not uts.tools Is Nothing Then
                AddHandler Me._tools.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            Me._useLargeImagesOnMenu = uts.useLargeImagesOnMenu
            Me._useLargeImagesOnToolbar = uts.useLargeImagesOnToolbar
            Me._runtimeCustomizationOptions = uts.runtimeCustomizationOptions
        End Sub

        Friend Sub InitializeSystemMenu(ByVal hMenu As IntPtr)
            Dim childForm As Form = Me.ActiveMdiChildForm
            Dim icon As Icon

            If Not Me.systemMenuImage Is Nothing Then
                Me.systemMenuImage.Dispose()
                Me.systemMenuImage = Nothing
            End If


            If Not Me.systemMenuImageStream Is Nothing Then
                Me.systemMenuImageStream.Close()
                Me.systemMenuImageStream = Nothing
            End If

            ' we need to set the system menu here
            If Me.MainMenuBar Is Nothing Then
                Return
            End If

            icon = childForm.Icon

            If Not icon Is Nothing Then
                Try
                    Dim validIcon As Boolean = True

                    If icon.Size <> Me.ImageSizeToolbarResolved Then
                        Try
                            Dim newIcon As New Icon(icon, Me.ImageSizeToolbarResolved)

                            If newIcon.Size <> icon.Size Then
                                Me.systemMenuImage = newIcon.ToBitmap()
                                validIcon = False
                            End If

                            If Not newIcon Is icon Then
                                newIcon.Dispose()
                            End If
                        Catch
                        End Try
                    End If

                    If validIcon Then
                        Me.systemMenuImageStream = New MemoryStream()
                        icon.Save(Me.systemMenuImageStream)
                        Me.systemMenuImageStream.Position = 0

                        Try
                            Me.systemMenuImage = Image.FromStream(Me.systemMenuImageStream)
                        Catch
                            Me.systemMenuImageStream.Close()
                            Me.systemMenuImageStream = Nothing

                            Dim iconSmall As Icon = Nothing

                            If icon.Size.Width > 16 Then
                                Try
                                    iconSmall = New Icon(icon, New Size(16, 16))
                                Catch
                                End Try
                            End If

                            If Not iconSmall Is Nothing Then
                                Me.systemMenuImage = iconSmall.ToBitmap()
                                iconSmall.Dispose()
                            Else
                                Me.systemMenuImage = icon.ToBitmap()
                            End If

                        End Try

                    End If
                Catch
                End Try
            End If

            Try
                ' No need to recreate the system menu for each activation
                ' if the associated form's system menu handle is the same.
                If Not Me.systemMenu Is Nothing AndAlso Me.systemMenu.OwnerInternal Is Me.MainMenuBar AndAlso Me.systemMenu.Handle = hMenu Then
                    Return
                End If

                Me._systemMenu = New SystemMenuTool(Me.MainMenuBar, hMenu)
                Me.systemMenu.PopuplateMenu(False)
            Finally
                If Not Me.systemMenu Is Nothing Then
                    If Not Me.systemMenuImage Is Nothing Then
                        Me.systemMenu.SharedProps.AppearancesSmall.Appearance.Image = Me.systemMenuImage
                    Else
                        Me.systemMenu.SharedProps.AppearancesSmall.Appearance.Image = GetCachedBitmap(CachedBitmapIndex.DefaultForm)
                    End If
                End If

                Me.DirtyChildElements()
            End Try
        End Sub

        Private Sub InitUserPreferenceChanged()
            Me.userPreferenceChangedHandler = New UserPreferenceChangedEventHandler(AddressOf OnUserPreferenceChanged)
            AddHandler SystemEvents.UserPreferenceChanged, Me.userPreferenceChangedHandler
        End Sub

        Private Sub InternalSetActiveMdiChildManager(ByVal newActiveMdiChildManager As UltraToolbarsManager, _
                                                     ByVal calledFromMdiChildActivate As Boolean)
            InternalSetActiveMdiChildManager(newActiveMdiChildManager, calledFromMdiChildActivate, False)
        End Sub

        Private Sub InternalSetActiveMdiChildManager(ByVal newActiveMdiChildManager As UltraToolbarsManager, ByVal calledFromMdiChildActivate As Boolean, ByVal remergeIfUnchanged As Boolean)

            Dim oldChildManager As UltraToolbarsManager = Me.m_activeMdiChildManager
            Dim somethingChanged As Boolean = False

            Me.hasBeenMergedAtLeastOnce = True

            Dim myForm As Form = Me.FindForm()
            Dim mdiChildForm As Form = Nothing
            If Not myForm Is Nothing AndAlso myForm.IsMdiContainer Then
                mdiChildForm = myForm.ActiveMdiChild

                If Not Me.formLoadProcessingDone Then
                    Me.OnFormLoad(myForm, New EventArgs())
                End If
            End If


            Try
                ' Force exit the edit mode before changing the context.
                ' 
                Me.ForceExitEditMode()

                ' Close the popups because a menu of the previous mdi child's
                ' toolbar may still be open.
                Me.PopupManager.CloseAllPopups()

                Me.toolbarWithCapture = Nothing

                If Not Me.m_activeMdiChildManager Is Nothing Then
                    ' If we aren't called from the mdi child activated event, we
                    ' should unhook the tools because the existing tools are no
                    ' longer relevant.
                    If Not calledFromMdiChildActivate OrElse _
                       Me._mdiMergeable Then
                        Me.DisconnectMergedTools()
                        Dim childForm As Form = Me.m_activeMdiChildManager.FindForm()
                        If Not childForm Is Nothing Then
                            childForm.ResumeLayout(True)
                        End If
                        If childForm Is Nothing OrElse _
                            childForm.MdiParent Is Nothing Then
                            Me.m_activeMdiChildManager.InternalSetMdiParentManager(Nothing)
                        End If

                        ' If one of the managers is not merging then we 
                        ' don't want to show the floating toolbars for
                        ' the mdi child on top of other mdi children.
                        If Not Me.MdiMergeable OrElse _
                           Not Me.m_activeMdiChildManager.MdiMergeable Then
                            Me.m_activeMdiChildManager.ShowFloatingWindows(myForm Is Nothing OrElse Not myForm.IsMdiContainer)
                        End If

                        ' Dirty all the elements so the toolbars also get updated.
                        '
                        If Not Me.m_activeMdiChildManager.DockWithinContainer Is Nothing Then
                            Me.m_activeMdiChildManager.DirtyAllElements()
                        End If

                        Me.m_activeMdiChildManager = Nothing
                        somethingChanged = True
                    End If
                End If

                If Not calledFromMdiChildActivate Then
                    Me.m_activeMdiChildManager = newActiveMdiChildManager
                ElseIf Not mdiChildForm Is Nothing Then
                    If Me.MdiMergeable Then
                        Me.m_activeMdiChildManager = UltraToolbarsManager.FromForm(mdiChildForm)
                        ' If this manager is non-mergeable then we don't
                        ' want to merge its toolbars into the mdi parent.
                        '
                        If Not Me.m_activeMdiChildManager Is Nothing AndAlso Not Me.m_activeMdiChildManager.MdiMergeable Then
                            Me.m_activeMdiChildManager = Nothing
                        End If
                    End If
                Else
                    Me.SetNonManagedActiveMdiChildForm(Nothing)

                    Me.RestoreMenus()

                    ' Dirty the main menu bar.
                    ' 
                    If Not Me.MainMenuBar Is Nothing Then
                        Dim uiElement As UIElement = Me.MainMenuBar.UIElement
                        If Not uiElement Is Nothing Then
                            uiElement.DirtyChildElements(True)
                        End If
                    End If

                    Return
                End If

                If Me.m_activeMdiChildManager Is Nothing Then
                    Me.SetNonManagedActiveMdiChildForm(mdiChildForm)
                    Me.CheckMdiChildWindowState()
                    Return
                Else
                    If calledFromMdiChildActivate AndAlso Not Me.m_activeMdiChildManager.MdiMergeable Then
                        Me.SetNonManagedActiveMdiChildForm(mdiChildForm)
                    Else
                        Me.HookActiveMdiChildEvents(mdiChildForm)
                    End If

                    ' If the same manager is already active then don't
                    ' remerge unless asked to.
                    If Me.m_activeMdiChildManager Is oldChildManager AndAlso Not remergeIfUnchanged Then
                        Me.CheckMdiChildWindowState()
                        Return
                    End If

                    Me.m_activeMdiChildManager.InternalSetMdiParentManager(Me)

                    Me.CheckMdiChildWindowState()

                    Me.MergeMdiChild(Me.m_activeMdiChildManager)

                    If calledFromMdiChildActivate Then
                        ' If one or the other is non-mergeable, show the
                        ' floating toolbars of the child.
                        If Not Me.MdiMergeable OrElse _
                           Not Me.m_activeMdiChildManager.MdiMergeable Then
                            Me.m_activeMdiChildManager.ShowFloatingWindows(True)
                        End If
                    Else
                        Me.m_activeMdiChildManager.ShowFloatingWindows(False)
                    End If

                    Me.m_activeMdiChildManager.DirtyChildElements(False)

                    ' Make sure visible floating toolbars have a floating window.
                    '
                    Dim toolbar As UltraToolbar
                    For Each toolbar In Me.Toolbars
                        If toolbar.VisibleResolved AndAlso _
                            toolbar.DockedPosition = DockedPosition.Floating AndAlso _
                            Me.GetFloatingWindow(toolbar) Is Nothing Then
                            Me.AddToolbarToDockArea(toolbar)
                        End If
                    Next toolbar

                    ' set this flag to true so that we dirty the element below
                    ' in the finally clause
                    somethingChanged = True
                End If
            Finally
                If somethingChanged Then
                    ' Dirty the child elements in the specified dock area control
                    ' 
                    Me.DirtyChildElements()

                    If Not Me.newMdiChildInitializing Is Nothing AndAlso _
                        Not Me.newMdiChildInitializing.DockWithinContainer Is Nothing Then
                        Me.newMdiChildInitializing.DockWithinContainer.ResumeLayout(True)

                        ' If the mdi child form is maximized, don't toggle the width
                        ' of the dockWithinContainer here.
                        '
                        If Me.DockWithinContainer Is Nothing OrElse mdiChildForm Is Nothing OrElse mdiChildForm.WindowState <> FormWindowState.Maximized Then
                            Me.ToggleContainerWidth()
                        End If

                        Dim formThatIsDockContainer As Form = TryCast(Me.DockWithinContainer, Form)
                        Dim tabbedMdiManager As Infragistics.Win.UltraWinTabs.ITabbedMdiManager
                        If formThatIsDockContainer Is Nothing Then
                            tabbedMdiManager = Nothing
                        Else
                            tabbedMdiManager = Infragistics.Win.UltraWinTabs.MdiParentManager.GetTabbedMdiManager(formThatIsDockContainer)
                        End If

                        ' With an enabled tabbed mdi manager, reset the redraw state
                        ' asynchronously.
                        ' 
                        If Not tabbedMdiManager Is Nothing AndAlso tabbedMdiManager.Enabled Then
                            Me.DockWithinContainer.BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf Me.ResetDockContainerRedrawState))
                        Else
                            Me.SetRedraw(True)
                        End If
                    End If

                    ' If the mdi child form is maximized, call ToggleContainerWidth
                    ' asynchronously so it gets called after the layouting is complete.
                    '
                    If Not Me.DockWithinContainer Is Nothing AndAlso Not mdiChildForm Is Nothing AndAlso mdiChildForm.WindowState = FormWindowState.Maximized Then
                        Me.DockWithinContainer.BeginInvoke(New MethodInvoker(AddressOf Me.ToggleContainerWidth))
                    End If
                End If

                Me._newMdiChildInitializing = Nothing
            End Try
        End Sub

        Private Sub InvalidateActiveTaskPaneToolbar()
            ' The reason we check for mdiParentManager being null is that when it's
            ' not null then this manager's activation state is same as mdi parent's.
            ' 
            If Me._mdiParentManager Is Nothing AndAlso Not Me.lastActiveTaskPane Is Nothing Then
                Me.InvalidateToolbar(Me.lastActiveTaskPane.HeaderToolbar)
            End If
        End Sub

        Friend Sub InvalidateToolbar(ByVal toolbar As UltraToolbar)
            If toolbar Is Nothing Then
                Return
            End If

            ' First get the root toolbar. If it has an owning task pane toolbar,
            ' then use that for the dock area check since all children
            ' belong to the same dock area.
            '  
            Dim root As UltraToolbar = If(toolbar.OwningTaskPaneToolbar Is Nothing, toolbar, toolbar.OwningTaskPaneToolbar)

            Dim dockArea As UltraToolbarsDockArea = Me.GetToolbarDockArea(root)

            If Not dockArea Is Nothing AndAlso dockArea.Visible AndAlso dockArea.IsHandleCreated Then
                Dim element As UIElement = CType(dockArea, IUltraControlElement).MainUIElement

                If Not element Is Nothing Then
                    element = element.GetDescendant(toolbar.UIElementType, toolbar)

                    If Not element Is Nothing Then
                        element.Invalidate(False)
                    End If
                End If
            End If
        End Sub

        Private Function IsEditorOnActiveForm(ByVal editor As EmbeddableEditorBase) As Boolean
            If Not Me.IsFormActive Then
                Return False
            End If

            ' if the editor isn't in the edit mode then return false
            '
            If Not editor.IsInEditMode Then
                Return False
            End If

            Dim owningElement As EmbeddableUIElementBase = editor.ElementBeingEdited

            Dim c As Control = If(owningElement Is Nothing, Nothing, owningElement.Control)

            If c Is Nothing Then
                Return False
            End If

            Return Utilities.IsActiveFormRelated(c)
        End Function

        Private Shared Function IsDescendantOf(ByVal potentialDescendant As IntPtr, ByVal potentialAncestor As IntPtr) As Boolean
            Dim c1 As Control = Control.FromHandle(potentialDescendant)
            Dim c2 As Control = Control.FromHandle(potentialAncestor)

            If c1 Is Nothing OrElse c2 Is Nothing Then
                Return False
            End If

            Dim parent As Control = c1.Parent
            While Not parent Is Nothing AndAlso parent.Handle <> potentialAncestor
                parent = parent.Parent
            End While

            Return Not parent Is Nothing AndAlso parent.Handle = potentialAncestor
        End Function

        Private Sub LoadHelper(ByVal stream As Stream, ByVal loadAsBinary As Boolean)
            Dim uts As UltraToolbarsStreamer = Nothing
            Dim formatter As IFormatter = Nothing

            Dim mainForm As Form = Me.FindForm()

            ' Suspend the layout on the main form so the layouting 
            ' does not happen while re/de-parenting the control 
            ' containers of docking areas.
            '
            If Not mainForm Is Nothing Then
                mainForm.SuspendLayout()
            End If

            Try
                Me._loading = True

                ' Make sure the control containers of docking areas are not located in the desktop.
                '
                If Not mainForm Is Nothing Then
                    Me.ReparentContainedControls(False)
                End If

                ' If a popup is open, close it.
                ' 
                Me.PopupManager.CloseAllPopups()

                ' This will close all open toolbar menus, including those in docking areas.
                '
                Me.CloseAllOpenToolbarSubmenus()

                ' Create the formatter based on the loadAsBinary setting
                '
                If loadAsBinary Then
                    Dim bf As BinaryFormatter = New BinaryFormatter()
                    bf.AssemblyFormat = FormatterAssemblyStyle.Simple
                    formatter = bf
                Else
                    Dim sf As SoapFormatter = New SoapFormatter()
                    sf.AssemblyFormat = FormatterAssemblyStyle.Simple
                    formatter = sf
                End If

                ' Set the Binder member of the formatter.
                '
                formatter.Binder = New Infragistics.Win.UltraWinToolbars.Serialization.Binder()

                Try
                    ' Do the load
                    ' 
                    uts = TryCast(formatter.Deserialize(stream), UltraToolbarsStreamer)
                Catch e As Exception
                    Throw New ApplicationException(SR.GetString("LE_V2_Exception_108"), e)
                End Try

                If Not uts Is Nothing Then
                    ' First remove the current toolbars from the docking areas.
                    '
                    Dim tb As UltraToolbar
                    For Each tb In Me._toolbars
                        Me.RemoveToolbarFromDockArea(tb)
                    Next tb

                    ' Initialize with all the deserialized members 
                    '
                    Me.InitializeFrom(uts)
                End If

                ' Initialize all the deserialized members, link tools to their
                ' property objects and toolbars.
                Me.HookupDeserializedObjects()

                ' Force all toolbars to be shown/hidden.
                '
                Me.lastHideToolbarsSetting = Not Me.HideToolbarsResolved
                Me.EvaluateToolbarVisibility()

                Me.DirtyChildElements()
            Finally
                Me._loading = False

                If Not mainForm Is Nothing Then
                    ' If the deserialization failed, then the docking areas may 
                    ' still be parented in the desktop.
                    '
                    ' Move all the docking areas back to their respective parents.
                    '
                    Try
                        Me.ReparentContainedControls(True)
                    Catch
                    End Try

                    mainForm.ResumeLayout(True)
                End If

                ' Notify the designer host of the change.
                '
                Me.NotifyDesignEnvironmentOfChange()
            End Try
        End Sub

        Private Sub MergeMdiChild(ByVal childToolbarsManager As UltraToolbarsManager)
            Dim origIsMergingMdiChild As Boolean = Me.isMergingMdiChild

            Me._isMergingMdiChild = True
            Try

                ' First add all the root tools of the child to the parent manager
                '
                Me.MergeMdiChildRootTools(childToolbarsManager)

                ' Show/hide the toolbars in the parent according to the
                ' settings of their child.
                ' 
                Me.MergeMdiChildToolbars(childToolbarsManager)

                ' Assign the child tool to the parent tool for all the tools.
                '
                Me.MergeMdiChildToolbarTools()

                ' At this point we need to reconnect any menu related stuff
                '
                Me.MergeMdiChildMenuTools()

            Finally
                Me._isMergingMdiChild = origIsMergingMdiChild
            End Try

            ' Since the toolbars have been synched up, set the floating window sizes.
            Dim floatingWindow As FloatingToolbarWindowBase
            For Each floatingWindow In Me.FloatingWindows
                ' Make sure the toolbar is floating.
                '
                If Not floatingWindow Is Nothing AndAlso Not floatingWindow.Toolbar Is Nothing AndAlso floatingWindow.Toolbar.DockedPosition = DockedPosition.Floating Then
                    floatingWindow.SetWindowSize()
                End If

                If Not CType(floatingWindow, Control).Visible AndAlso floatingWindow.Toolbar.VisibleResolved AndAlso floatingWindow.Toolbar.DockedPosition = DockedPosition.Floating Then
                    floatingWindow.ShowNoActivate()
                End If
            Next floatingWindow
        End Sub

    End Class
End Namespace
