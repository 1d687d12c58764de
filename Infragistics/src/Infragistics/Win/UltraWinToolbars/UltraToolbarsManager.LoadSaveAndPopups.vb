#Region " Imports "

Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinToolbars.Design

#End Region ' Imports


Namespace Infragistics.Win.UltraWinToolbars

    Partial Public Class UltraToolbarsManager
        Inherits UltraComponentControlManagerBase

#Region " Internal Properties "

        ''' <summary>
        ''' Gets a value indicating whether the tooltips are shown.
        ''' </summary>
        Friend ReadOnly Property ShowToolTipsResolved() As Boolean
            Get
                ' Tooltips are never shown at design time, whatever ShowToolTips says.
                Return Me.ShowToolTips AndAlso Not Me.IsDesignMode
            End Get
        End Property

        Friend ReadOnly Property SettingsSequence() As Integer
            Get
                Return Me._settingsSequence
            End Get
        End Property

        ''' <summary>
        ''' Returned the cached system menu if there is an active child form that is currently being displayed.
        ''' </summary>
        ''' <value>
        ''' If there is a currently visible child form then <see cref="SystemMenuTool"/> will be returned; otherwise a null reference.
        ''' </value>
        Friend ReadOnly Property SystemMenu() As SystemMenuTool
            Get
                ' If we are in customize mode return null
                '
                If Me.Customizing Then
                    Return Nothing
                End If

                ' The cached system menu is returned only for an active MDI child that shows at
                ' least one of the control, minimize or maximize boxes.
                Dim actMdiChild As Form = Me.ActiveMdiChildForm
                If Not actMdiChild Is Nothing _
                  AndAlso (actMdiChild.ControlBox OrElse actMdiChild.MinimizeBox OrElse actMdiChild.MaximizeBox) Then
                    Return Me._systemMenu
                End If

                Return Nothing
            End Get
        End Property

        Friend ReadOnly Property TextEditor() As EditorWithText
            Get
                ' The editor is created once, and its events are hooked only on that first
                ' creation.
                If Me._textEditor Is Nothing Then
                    ' for stand alone ultra combo. created lazily
                    Me._textEditor = New EditorWithText()

                    ' hook into the editor events
                    Me.HookEditorEvents(Me._textEditor)
                End If

                Return Me._textEditor
            End Get
        End Property

        ''' <summary>
        ''' Returns the current tooltip text for a toolbar close button.
        ''' </summary>
        Friend ReadOnly Property ToolbarCloseButtonToolTipText() As String
            Get
                Return SR.GetString("ToolbarCloseButtonToolTip")
            End Get
        End Property

        Friend ReadOnly Property ToolbarListMenuAgent() As ToolbarListMenuAgent
            Get
                If Me._toolbarListMenuAgent Is Nothing Then
                    Me._toolbarListMenuAgent = New ToolbarListMenuAgent(Me)
                End If

                Return Me._toolbarListMenuAgent
            End Get
        End Property

        Friend Property ToolBeingCustomized() As ToolBase
            Get
                Return Me._toolBeingCustomized
            End Get

            Set(ByVal value As ToolBase)
                Dim prevTool As ToolBase = Me._toolBeingCustomized

                Me._toolBeingCustomized = value

                ' Dirty the tool being customized.
                ' 
                If Not Me._toolBeingCustomized Is Nothing AndAlso Not Me._toolBeingCustomized.UIElement Is Nothing Then
                    Me._toolBeingCustomized.UIElement.Invalidate(False)
                End If
                If Not prevTool Is Nothing AndAlso Not prevTool.UIElement Is Nothing Then
                    prevTool.UIElement.Invalidate(False)
                End If

                ' Set the active tool in the customize dialog.
                '
                If Not Me.customizeDialog Is Nothing Then
                    ' The dialog receives the mouse position at the moment of assignment.
                    Me.customizeDialog.OnNewCustomizeToolSelected(value, Control.MousePosition)
                End If
            End Set
        End Property

        Friend ReadOnly Property ToolBeingDragged() As ToolBase
            Get
                Return Me._toolBeingDragged
            End Get
        End Property

        Friend ReadOnly Property ToolbarBeingDragged() As UltraToolbar
            Get
                Return Me._toolbarBeingDragged
            End Get
        End Property

        Friend ReadOnly Property ToolBeingEdited() As ToolBase
            Get
                ' Use ToolBeingEdited of the merged manager.
                ' 
                If Not MdiParentManager Is Nothing AndAlso IsMdiMerged Then
                    Return MdiParentManager.ToolBeingEdited
                Else
                    Return Me._toolBeingEdited
                End If
            End Get
        End Property

        Friend ReadOnly Property ToolBeingResized() As ToolBase
            Get
                Return Me._toolBeingResized
            End Get
        End Property

        ''' <summary>
        ''' Walks up through the owning menus until a tool owned by a toolbar is found. Returns
        ''' Nothing as soon as a tool is owned by neither a toolbar nor a menu.
        ''' </summary>
        Friend ReadOnly Property ToolbarToolWithFocus() As ToolBase
            Get
                Dim tool As ToolBase = Me.ToolWithFocus

                While Not tool Is Nothing
                    If tool.OwnerIsToolbarInternal Then
                        Return tool
                    ElseIf Not tool.OwnerIsMenuInternal Then
                        Return Nothing
                    End If

                    tool = tool.OwningMenuInternal
                End While

                ' if we get here then there is either no tool with 
                ' the focus or its popup has been closed so that 
                ' there is no popup
                '
                Return Nothing
            End Get
        End Property

        Friend Property ToolbarWithCapture() As UltraToolbar
            Get
                ' Always use the toolbarWithCapture of the merged manager instead
                ' of the child so that at any given time only one toolbar will
                ' be in a capture mode across all the managers.
                ' 
                ' ------------------------------------------------------------------
                If Not Me._mdiParentManager Is Nothing Then
                    Return Me._mdiParentManager.ToolbarWithCapture
                End If
                ' ------------------------------------------------------------------

                Return Me._toolbarWithCapture
            End Get

            Set(ByVal value As UltraToolbar)
                ' Always use the toolbarWithCapture of the merged manager instead
                ' of the child so that at any given time only one toolbar will
                ' be in a capture mode across all the managers.
                ' 
                ' --------------------------------------------------------------------
                If Not Me._mdiParentManager Is Nothing Then
                    Me._mdiParentManager.ToolbarWithCapture = value
                    Return
                End If
                ' --------------------------------------------------------------------

                ' Don't allow value to be set to null if the
                ' AllowToolbarCaptureRelease is false
                ' 
                If value Is Nothing AndAlso Not Me.AllowToolbarCaptureRelease Then
                    Return
                End If

                ' Keep track of the previous toolbarWithCapture.
                ' 
                Dim prevToolbarWithCapture As UltraToolbar = Me._toolbarWithCapture

                ' If the value is set to null ensure that the next
                ' move over the toolbars will show all non-recently 
                ' used tools
                '
                If value Is Nothing Then
                    ' Releasing capture resets HideNonRecentlyUsedItems and closes the old
                    ' toolbar's submenus before the field is cleared. After the field is cleared,
                    ' that toolbar can no longer be reached here.
                    Me.HideNonRecentlyUsedItems = True

                    If Not Me._toolbarWithCapture Is Nothing Then
                        Me._toolbarWithCapture.IsMenuAnimationActive = True
                        Me._toolbarWithCapture.CloseOpenSubmenuTools(Nothing)
                    End If

                ElseIf Not value.RootToolbars Is Nothing Then
                    Return
                End If

                Me._toolbarWithCapture = value

                ' Ensure that the dropdown flag is set to false
                '
                If Not Me._toolbarWithCapture Is Nothing Then
                    Me._toolbarWithCapture.AutoDropDownMode = False
                End If

                ' Notify accessibility object if the toolbar with capture changes.
                ' 
                ' ------------------------------------------------------------------
                If prevToolbarWithCapture IsNot Me._toolbarWithCapture Then
                    If Not prevToolbarWithCapture Is Nothing AndAlso Not prevToolbarWithCapture.DockArea Is Nothing Then
                        prevToolbarWithCapture.DockArea.AccessibilityNotifyClientsInternal(AccessibleEvents.SystemMenuEnd, -1)
                    End If

                    If Not Me._toolbarWithCapture Is Nothing AndAlso Not Me._toolbarWithCapture.DockArea Is Nothing Then
                        Me._toolbarWithCapture.DockArea.AccessibilityNotifyClientsInternal(AccessibleEvents.SystemMenuStart, -1)
                    End If
                End If
                ' ------------------------------------------------------------------
            End Set
        End Property

        Friend ReadOnly Property ToolWithFocus() As ToolBase
            Get
                ' A tool in edit mode counts as focused even without toolbar capture. Otherwise
                ' _activeTool counts only while a toolbar has capture.
                If Not Me._toolBeingEdited Is Nothing Then
                    Return Me._toolBeingEdited
                ElseIf Me._toolbarWithCapture Is Nothing Then
                    ' The activeTool may still contain a reference to a tool but doesn't 
                    ' actually have the focus until we enter the modal loop
                    '
                    Return Nothing
                Else
                    Return Me._activeTool
                End If
            End Get
        End Property

        Friend ReadOnly Property ToolTip() As ToolTip
            Get
                If Me._toolTip Is Nothing Then
                    ' The tooltip is created with the container current at first access. Later
                    ' changes to DockWithinContainer do not reach it.
                    Me._toolTip = New ToolTip(Me.DockWithinContainer)
                End If

                Return Me._toolTip
            End Get
        End Property

        Friend Shared ReadOnly Property ToolTypes() As Hashtable
            Get
                If _toolTypes Is Nothing Then
                    ' A shared table, filled only by tool type registration.
                    _toolTypes = New Hashtable(15)
                    ' We don't need to prefill it.
                End If

                Return _toolTypes
            End Get
        End Property

        ''' <summary>
        ''' Based on whether we are merged and the property setting. This
        ''' property is used by the menu tools on the toolbars.
        ''' </summary>
        Friend ReadOnly Property UseLargeImagesOnMenuResolved() As Boolean
            Get
                ' A merged child takes the parent's setting. Its own UseLargeImagesOnMenu applies
                ' only when it is not merged.
                If Not Me.MdiParentManager Is Nothing AndAlso Me.IsMdiMerged Then Return Me.MdiParentManager.UseLargeImagesOnMenuResolved

                Return Me.UseLargeImagesOnMenu
            End Get
        End Property

        ''' <summary>
        ''' Based on whether we are merged and the property setting. This
        ''' property is used by the tools on the toolbars.
        ''' </summary>
        Friend ReadOnly Property UseLargeImagesOnToolbarResolved() As Boolean
            Get
                ' A merged child takes the parent's setting. Its own UseLargeImagesOnToolbar
                ' applies only when it is not merged.
                If Not Me.MdiParentManager Is Nothing AndAlso Me.IsMdiMerged Then Return Me.MdiParentManager.UseLargeImagesOnToolbarResolved

                Return Me.UseLargeImagesOnToolbar
            End Get
        End Property

#Region " System Colors Properties / Methods "

        Friend ReadOnly Property GradientBlend() As Blend
            Get
                ' This blend exists only for the VisualStudio2005 style with themes active.
                ' Otherwise Nothing is returned.
                If Me.Style = ToolbarStyle.VisualStudio2005 AndAlso Me.ThemesActive Then
                    If _gradientBlend Is Nothing Then
                        _gradientBlend = New Blend

                        ' initialize factors and positions for rendering selection highlight gradients
                        Dim factors() As Single = {0.0F, 0.1F, 0.35F, 1.0F, 1.0F}
                        Dim positions() As Single = {0.0F, 0.5F, 0.6F, 0.95F, 1.0F}

                        ' Assign to arrays directly using an initializer.
                        _gradientBlend.Factors = factors
                        _gradientBlend.Positions = positions
                    End If

                    Return _gradientBlend
                End If

                Return Nothing
            End Get
        End Property

        Friend ReadOnly Property CheckColumnGradientBlend() As System.Drawing.Drawing2D.Blend
            Get
                If Not Me.MSColors Is Nothing Then
                    If Me._checkColumnGradientBlend Is Nothing Then
                        Me._checkColumnGradientBlend = New System.Drawing.Drawing2D.Blend

                        ' The factor reaches 1 at 0.49 of the span and stays full to the end. Both
                        ' arrays must keep equal length, with positions running from 0 to 1.
                        Dim factors() As Single = {0.0F, 0.1F, 1.0F, 1.0F}
                        Dim positions() As Single = {0.0F, 0.29F, 0.49F, 1.0F}

                        ' Assign to arrays directly using an initializer.
                        Me._checkColumnGradientBlend.Factors = factors
                        Me._checkColumnGradientBlend.Positions = positions
                    End If

                    Return Me._checkColumnGradientBlend
                End If

                Return Nothing
            End Get
        End Property

        Friend ReadOnly Property MSColors() As MicrosoftColorTable

            Get
                ' A custom color table overrides every style, even for a merged child.
                If MicrosoftColorTable.CustomColorTable IsNot Nothing Then
                    Return MicrosoftColorTable.CustomColorTable
                End If

                ' A child with a parent manager always uses the parent's colors, whatever its own
                ' Style.
                If Not MdiParentManager Is Nothing Then
                    Return MdiParentManager.MSColors
                ElseIf Style = ToolbarStyle.Office2003 Then
                    Return Office2003ColorTable.Colors
                ElseIf Style = ToolbarStyle.VisualStudio2005 Then
                    Return VisualStudio2005ColorTable.Colors
                End If

                Return Nothing
            End Get

        End Property

        Friend ReadOnly Property ThemesActive() As Boolean
            Get
                ' All four conditions must hold. SupportThemes False disables themed drawing even
                ' on a themed system.
                Return Me.SupportThemes _
                        AndAlso XPThemes.ThemesSupported _
                        AndAlso XPThemes.IsThemeActive _
                        AndAlso XPThemes.AppControlsThemeThemed
            End Get
        End Property


#End Region ' System Colors Properties / Methods

#End Region ' Internal Properties

#Region " Private Properties "

        Private ReadOnly Property CachedToolsList() As ArrayList
            Get
                ' The sorted list is rebuilt only when Tools.Version differs from the cached
                ' version. Callers receive the cached list itself, so changing it changes the
                ' cache until the next rebuild.
                If Me.cachedToolsVersion <> Me.Tools.Version Then
                    Me.cachedTools = New ArrayList(Me.Tools.Count)

                    ' iterate all top level tools and add them to our cached list
                    Dim tool As ToolBase
                    For Each tool In Me.Tools
                        Me.cachedTools.Add(tool)
                    Next tool

                    ' now sort the list
                    Me.cachedTools.Sort(New UltraToolbarsManager.ToolListComparer())

                    Me.cachedToolsVersion = Me.Tools.Version
                End If

                Return Me.cachedTools
            End Get
        End Property

        Private ReadOnly Property ContextMenuUltras() As Hashtable
            Get
                If Me._contextMenuUltras Is Nothing Then
                    Me._contextMenuUltras = New Hashtable()
                End If

                Return Me._contextMenuUltras
            End Get
        End Property

        Private ReadOnly Property QuickToolCustomizer() As QuickToolCustomizer
            Get
                If Me._quickToolCustomizer Is Nothing Then
                    Me._quickToolCustomizer = New QuickToolCustomizer()
                End If

                Return Me._quickToolCustomizer
            End Get
        End Property ' QuickToolCustomizer

        Private Property LastActiveTaskPane() As UltraTaskPaneToolbar
            Get
                Return Me._lastActiveTaskPane
            End Get
            Set(ByVal value As UltraTaskPaneToolbar)
                ' invalidate the current active task pane's captionui element
                ' so it is painted in the inactive mode
                '
                Me.InvalidateActiveTaskPaneToolbar()

                Me._lastActiveTaskPane = value

                ' invalidate the current active task pane's captionui element
                ' so it is painted in the active mode
                If value IsNot Nothing Then
                    ' The new pane repaints as active only while the form is active.
                    If Me.IsFormActive Then
                        Me.InvalidateActiveTaskPaneToolbar()
                    End If
                End If
            End Set
        End Property ' LastActiveTaskPane

        Private ReadOnly Property ToolbarPagerControlList() As Hashtable
            Get
                If Me.toolbarPagerControlsList Is Nothing Then
                    Me.toolbarPagerControlsList = New Hashtable(10)
                End If

                Return Me.toolbarPagerControlsList
            End Get
        End Property

        Private ReadOnly Property ToolTipDisplayModeDelayTimer() As System.Windows.Forms.Timer
            Get
                If _toolTipDisplayModeDelayTimer Is Nothing Then
                    ' Created disabled, with the Tick handler attached only once, on first access.
                    _toolTipDisplayModeDelayTimer = Utilities.CreateTimer()
                    _toolTipDisplayModeDelayTimer.Enabled = False
                    AddHandler _toolTipDisplayModeDelayTimer.Tick, AddressOf ToolTipDisplayModeDelayTimerExpired
                End If

                Return _toolTipDisplayModeDelayTimer
            End Get
        End Property ' ToolTipDisplayModeDelayTimer

#End Region ' Private Properties

#Region " Methods "

        ''' <summary>
        ''' Displays the customize dialog 
        ''' </summary>
        ''' <exception cref="InvalidOperationException">The method was called when there was no <see cref="DockWithinContainer"/> property (e.g. <see cref="Form"/> property) value.</exception>
        Public Sub Customize()

            If Me.DockWithinContainer Is Nothing Then
                Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_104"))
            End If

            Dim dlg As CustomizeDialog = Nothing

            Try
                dlg = Me.CreateCustomizeDialog()
            Catch
                Dim args As New BeforeDisplayCustomizeDialogEventArgs(Nothing)
                Me.FireEvent(ToolbarEventIds.BeforeDisplayCustomizeDialog, args)
                Return
            End Try

            If dlg Is Nothing Then
                Return
            End If

            ' Keep track of the customize tool for clients
            ' as well as quick tool customizer stuff.
            '
            Me._customizeDialog = dlg.ToolCustomizer

            ' Indicates whether the dock areas entered the customizing mode
            ' and therefore have to be taken out of it again.
            '
            Dim endCustomizationSuccessful As Boolean = False

            ' Remember the fade delay so that the floating toolbars can be
            ' synchronized if it was changed during the customization.
            ' 
            Dim origFloatingToolbarFadeDelay As Integer = Me.floatingToolbarFadeDelay

            ' Ensure that we exit the inplace edit mode before opening the
            ' customize dialog.
            '
            Me.ForceExitEditMode()

            ' Every path out of this Try, including the Exit Try on cancel, runs the Finally
            ' below. That restores _customizing, disposes the dialog's tool customizer and
            ' refreshes the UI.
            Try
                ' set the flag indicating that we are now in the 
                ' customizing mode
                '
                Me._customizing = True

                ' Update the status bar to allow tools in 
                ' the bar to remain activateable.
                '
                Me.RefreshStatusBar()

                Me.DockWithinContainer.SuspendLayout()

                Dim i As Integer
                ' dockAreas holds four slots, 0 to 3, one per docked position. Empty slots are
                ' skipped.
                For i = 0 To 3
                    If Not Me.dockAreas(i) Is Nothing Then
                        Me.dockAreas(i).OnBeginCustomizing()
                    End If
                Next

                Me.DockWithinContainer.ResumeLayout(True)

                ' Set only after every dock area has entered customizing mode. If
                ' OnBeginCustomizing throws, the Finally skips OnEndCustomizing.
                endCustomizationSuccessful = True

                Me.NotifyToolsOfCustomizeModeChange()

                ' Set the toolbarWithCapture to null so we don't show a dropdown
                ' when clicking the escape key
                ' 
                Me._toolbarWithCapture = Nothing

                ' Set the active tool to null to reset the focus.
                ' 
                Me.InternalSetActiveTool(Nothing, True, True)

                ' dirty the display
                '
                Me.DirtyChildElements()

                ' set the start position of the form
                ' 
                dlg.StartPosition = FormStartPosition.CenterParent

                ' let the user cancel this
                '
                Dim e As New BeforeDisplayCustomizeDialogEventArgs(dlg)
                Me.FireEvent(ToolbarEventIds.BeforeDisplayCustomizeDialog, e)

                ' Cancelling skips showing the dialog, but the dock areas have already entered
                ' customizing mode. The Finally takes them out again.
                If e.Cancel Then
                    Exit Try
                End If

                ' The inner Finally always unhooks ActivationChanged and MouseHook, even when the
                ' dialog or the event handlers throw.
                Try
                    Try

                        ' The UnmanagedCode assert covers only the ActivationChanged subscription.
                        ' Any failure there is swallowed, so customizing proceeds without that
                        ' handler.
                        Dim perm As New System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)

                        perm.Assert()

                        AddHandler DropDownManager.ActivationChanged, AddressOf OnActivationChanged

                        System.Security.CodeAccessPermission.RevertAssert()
                    Catch
                    End Try
                    AddHandler MouseHook, AddressOf OnMouseHookMessageReceived

                    Me.customizeDialog.OnEnterCustomizeMode(Me)

                    ' Use the IUIService to show the dialog if there is one
                    '
                    Try
                        Dim svc As System.Windows.Forms.Design.IUIService = TryCast(Me.GetService(GetType(System.Windows.Forms.Design.IUIService)), System.Windows.Forms.Design.IUIService)

                        If Not svc Is Nothing Then
                            svc.ShowDialog(dlg)
                        Else
                            dlg.ShowDialog(Me.FindContainer())
                        End If
                    Catch
                    End Try

                    Me.customizeDialog.OnExitCustomizeMode()

                    ' After customizing event.
                    '
                    Me.FireEvent(ToolbarEventIds.AfterCustomizeDialogClosed, New EventArgs())
                Finally
                    ' Unhook from the ActivationChanged event after the customize dialog
                    ' closes.
                    ' 
                    RemoveHandler DropDownManager.ActivationChanged, AddressOf OnActivationChanged

                    RemoveHandler MouseHook, AddressOf OnMouseHookMessageReceived
                End Try

            Finally

                ' flag that we are not customizing anymore
                '
                Me._customizing = False

                ' Keep track of the customize tool for clients
                ' as well as quick tool customizer stuff.
                '
                Me._toolBeingCustomized = Nothing
                Me.menuItemBeingCustomized = Nothing

                ' Disposes the ToolCustomizer held in customizeDialog, not the dialog form that
                ' dlg refers to.
                If customizeDialog IsNot Nothing Then
                    customizeDialog.Dispose()
                End If

                Me._customizeDialog = Nothing

                If endCustomizationSuccessful Then
                    Me.DockWithinContainer.SuspendLayout()

                    Dim i As Integer
                    For i = 0 To 3
                        If Not Me.dockAreas(i) Is Nothing Then
                            Me.dockAreas(i).OnEndCustomizing()
                        End If
                    Next

                    Me.DockWithinContainer.ResumeLayout(True)
                End If

                Me.NotifyToolsOfCustomizeModeChange()

                ' close all open popups
                '
                Me.CloseAllOpenToolbarSubmenus()

                ' invalidate the tool non-client areas
                '
                Me.DirtyChildElements()

                Me.RefreshStatusBar()

                ' The floating windows are resynchronized only when the fade delay changed during
                ' customizing, and not at design time.
                If Me.floatingToolbarFadeDelay <> origFloatingToolbarFadeDelay AndAlso Not MyBase.DesignMode Then
                    ' Also call NotifyFloatingWindowsOfToolbarFadeTimerChange which will
                    ' synchronize the floating windows with their toolbars.
                    ' 
                    Me.CheckFloatingToolbarFadeTimerState()
                    Me.NotifyFloatingWindowsOfToolbarFadeTimerChange()
                End If
            End Try
        End Sub 'Customize

        Public Shared Function FromContainer(ByVal container As Control) As UltraToolbarsManager

            If Not container Is Nothing AndAlso container.Controls.Count > 0 Then
                Dim dockArea As UltraToolbarsDockArea = Nothing
                Dim ctrl As Control

                ' Only direct children are searched. A dock area counts only if its manager docks
                ' within this same container.
                For Each ctrl In container.Controls

                    dockArea = TryCast(ctrl, UltraToolbarsDockArea)

                    If Not dockArea Is Nothing Then
                        If Not dockArea.ToolbarsManager Is Nothing AndAlso dockArea.ToolbarsManager.DockWithinContainer Is container Then
                            Return dockArea.ToolbarsManager
                        End If
                    End If

                Next

            End If

            Return Nothing

        End Function 'FromContainer

        Public Shared Function FromForm(ByVal form As Form) As UltraToolbarsManager
            Return UltraToolbarsManager.FromContainer(form)
        End Function 'FromForm

        Public Function GetCategories() As String()
            Dim categoryList As New ArrayList(Me.Tools.Count)

            ' Check to see if we have a merged tools collection. If we do then
            ' iterate over that as well and add any categories into the list.
            ' 
            Dim toolsCollection As ToolsCollectionBase = Me.Tools

            ' Visits Tools first, then MergedTools once. If MergedTools is Nothing, the second
            ' assignment ends the loop.
            Do While Not toolsCollection Is Nothing

                ' iterate over the tools collection, tallying up the
                ' categoires
                '
                Dim tool As ToolBase
                For Each tool In toolsCollection
                    ' ignore hidden tools
                    '
                    If Not tool.IsHiddenByMdiMerge Then
                        ' Tools with an empty category are skipped. Duplicates are dropped by a
                        ' case-sensitive Contains, so categories differing only in case are both
                        ' listed.
                        If Not String.Equals(tool.CategoryResolved, String.Empty) AndAlso Not categoryList.Contains(tool.CategoryResolved) Then
                            categoryList.Add(tool.CategoryResolved)
                        End If
                    End If
                Next tool

                If toolsCollection IsNot Me.MergedTools Then
                    toolsCollection = Me.MergedTools
                Else
                    toolsCollection = Nothing
                End If

            Loop

            categoryList.TrimToSize()

            ' return the categories in a string array
            '
            Return CType(categoryList.ToArray(GetType(String)), String())
        End Function 'GetCategories

        Public Function GetCategoryTools(ByVal requestedCategory As String) As ToolBase()
            Dim toolList As New ArrayList(Me.Tools.Count)

            ' Check to see if we have a merged tools collection. If we do then
            ' iterate over that as well and add any matching tools into the list.
            ' 
            Dim toolsCollection As ToolsCollectionBase = Me.Tools

            Do While Not toolsCollection Is Nothing

                ' iterate over the tools collection, selecting the tools
                ' in the requested category
                '
                Dim tool As ToolBase
                For Each tool In toolsCollection
                    ' ignore hidden tools
                    '
                    If Not tool.IsHiddenByMdiMerge Then
                        ' Case-insensitive match using the current culture. Tools with a Nothing
                        ' or empty category never match.
                        If Not tool.CategoryResolved Is Nothing AndAlso tool.CategoryResolved.Length > 0 AndAlso tool.CategoryResolved.ToUpper(CultureInfo.CurrentCulture) = requestedCategory.ToUpper(CultureInfo.CurrentCulture) Then
                            toolList.Add(tool)
                        End If
                    End If
                Next tool

                If toolsCollection IsNot Me.MergedTools Then
                    toolsCollection = Me.MergedTools
                Else
                    toolsCollection = Nothing
                End If

            Loop

            toolList.TrimToSize()

            ' return the tools in an array
            '
            Return CType(toolList.ToArray(GetType(ToolBase)), ToolBase())
        End Function 'GetCategoryTools

        Public Function GetDockHeight(ByVal dockArea As DockedPosition) As Integer
            ' Floating has no slot in dockAreas. The other DockedPosition values index the array
            ' directly by their numeric value.
            If dockArea = DockedPosition.Floating Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_105"))
            End If

            Return Me.dockAreas(CInt(dockArea)).Height
        End Function 'GetDockHeight

        Public Function GetDockWidth(ByVal dockArea As DockedPosition) As Integer
            If dockArea = DockedPosition.Floating Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_106"))
            End If

            Return Me.dockAreas(CInt(dockArea)).Width
        End Function 'GetDockWidth

        Public Function GetToolThatContainsControl(ByVal containedControl As Control) As ToolBase
            If containedControl Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LER_Exception_13"))
            End If

            Dim tool As ToolBase = Nothing

            ' check the manager that we are merged into first
            '
            If Not Me.MdiParentManager Is Nothing AndAlso Me.IsMdiMerged Then
                tool = Me.MdiParentManager.GetToolThatContainsControl(containedControl)
            End If

            If Not tool Is Nothing Then
                Return tool
            End If

            tool = Me.Tools.GetToolThatContainsControl(containedControl)

            If Not tool Is Nothing Then
                Return tool
            End If

            If Not Me._mergedTools Is Nothing Then
                Return Me._mergedTools.GetToolThatContainsControl(containedControl)
            End If

            Return Nothing
        End Function 'GetToolThatContainsControl

        Public Sub LoadFromBinary(ByVal stream As Stream)
            Me.LoadHelper(stream, True)
        End Sub 'LoadFromBinary

        Public Sub LoadFromBinary(ByVal filename As String)
            Dim file As New FileStream(filename, FileMode.Open, FileAccess.Read)
            Try
                Me.LoadHelper(file, True)
            Finally
                ' The file is closed even if loading throws.
                file.Close()
            End Try
        End Sub 'LoadFromBinary

        Public Sub LoadFromXml(ByVal stream As Stream)
            Me.LoadHelper(stream, False)
        End Sub 'LoadFromXml

        Public Sub LoadFromXml(ByVal filename As String)
            Dim file As New FileStream(filename, FileMode.Open, FileAccess.Read)
            Try
                Me.LoadHelper(file, False)
            Finally
                file.Close()
            End Try
        End Sub 'LoadFromXml

        Friend Sub OnPopupOpening(ByVal tool As PopupToolBase)
            ' The owned form's Deactivate event is hooked only when the first popup opens, that
            ' is, when none is current.
            If Me.CurrentPopupControl Is Nothing Then

                ' hook the deactivation of the owned form so the popups
                ' can be closed
                '
                Me.HookOwnedFormDeactivateEvent()

            End If
        End Sub 'OnPopupOpening

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub RefreshOpenLeafMenu()

            ' A snapshot of PopupControls is taken so the loop is unaffected if refreshing a popup
            ' changes the open popup list.
            Dim popupControlBases As PopupControlBase() = CType(Me.PopupControls.ToArray(GetType(PopupControlBase)), PopupControlBase())
            'Get list of all open popups
            'Iterate and if their control element is not null then call refreshleafmenu
            Dim popped As PopupControlBase
            For Each popped In popupControlBases
                If popped IsNot Nothing _
                        AndAlso Not popped.IsDisposed _
                        AndAlso popped.ControlElement IsNot Nothing _
                        Then

                    ' We can't actually refresh the contents if any of the items are in an 
                    ' edit mode, otherwise they remove themselves from the edit area. So, 
                    ' just skip refreshing the contents
                    '
                    If popped.MenuAgent IsNot Nothing _
                        AndAlso popped.MenuAgent.PopupTool IsNot Nothing _
                        AndAlso Me.ToolBeingEdited Is Nothing _
                    Then
                        ' Contents are rebuilt only when no menu item in this popup has an open
                        ' submenu.
                        If popped.MenuAgent.ActiveMenuItem Is Nothing OrElse Not popped.MenuAgent.ActiveMenuItem.IsOpen Then

                            popped.MenuAgent.PopupTool.RefreshDropDownContents()

                        End If
                    End If

                    ' The size is recalculated and the popup dirtied even when the contents were
                    ' not rebuilt.
                    popped.MenuAgent.RecalculateDropdownSize()
                    popped.ControlElement.DirtyChildElements()

                    ' An exact type test, so a class derived from UltraToolbarsDockArea placed
                    ' here is not dirtied.
                    If popped.Controls.Count > 0 AndAlso CObj(popped.Controls(0)).[GetType]() Is GetType(UltraToolbarsDockArea) Then
                        CType(popped.Controls(0), UltraToolbarsDockArea).ControlElement.DirtyChildElements()
                    End If

                End If

            Next 'Next control

        End Sub 'RefreshOpenLeafMenu

        Public Sub RefreshMerge()
            If Not Me.IsMdiMerged Then Return

            ' A merged child forwards to its parent. Only the parent, with an active child
            ' manager, re-runs the merge.
            If Not Me.MdiParentManager Is Nothing Then
                Me.MdiParentManager.RefreshMerge()
            ElseIf Not Me.ActiveMdiChildManager Is Nothing Then

                ' Redraw is suspended during the re-merge, and the Finally always turns it back
                ' on, even if merging throws.
                Me.SetRedraw(False)
                Try
                    Me.ActiveTool = Nothing
                    Me.InternalSetActiveMdiChildManager(Me.ActiveMdiChildManager, Me.MdiMergeable, True)
                Finally
                    Me.SetRedraw(True)
                End Try
            End If
        End Sub 'RefreshMerge

        Public Shared Function RegisterCustomToolType( _
            ByVal toolProvider As IToolProvider, _
            ByVal toolID As Guid, _
            ByVal customizerDisplayName As String, _
            ByVal instanceNameBase As String) As Boolean
            Return UltraToolbarsManager.RegisterToolType(toolProvider, toolID, customizerDisplayName, instanceNameBase, True)
        End Function 'RegisterCustomToolType

        Public Sub ResetState()
            Me.ResetUsageData()

            ' delete all the toolbar customizations
            ' had to make a copy into an object array because the CopyTo(
            ' method of the collection copies into Toolbar not UltraToolbar
            '
            Dim objTbs() As Object = Me.Toolbars.All

            Dim tb As UltraToolbar
            For Each tb In objTbs
                ' Only non-stock toolbars are removed. Stock toolbars stay and only lose their
                ' tool customizations.
                If Not tb.IsStockToolbar Then
                    Me.Toolbars.Remove(tb)
                Else
                    tb.Tools.ResetCustomizations()
                End If
            Next tb

            ' reset tools all the customizations
            '
            Dim tool As ToolBase
            Dim instanceTool As ToolBase
            For Each tool In Me.Tools

                ' Both the root tool and every instance sharing its SharedProps are reset.
                tool.ResetState()

                For Each instanceTool In tool.SharedProps.ToolInstances
                    instanceTool.ResetState()
                Next instanceTool
            Next tool

            ' dirty everything
            '
            Me.DirtyAllElements()
        End Sub 'ResetState

        <Obsolete("The 'ResetToolbarsAndTools' method has been deprecated. Use the 'ResetState' method instead.", False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetToolbarsAndTools()
            Me.ResetState()
        End Sub 'ResetToolbarsAndTools

        ''' <summary>
        ''' Resets the Usage data
        ''' </summary>
        Public Sub ResetUsageData()
            ' reset usage information

            ' reset tools
            Dim tool As ToolBase
            Dim instanceTool As ToolBase
            For Each tool In Me.Tools

                tool.ResetClickCount()

                For Each instanceTool In tool.SharedProps.ToolInstances
                    ' Click counts and the recently-used override are reset on every instance. The
                    ' root tool only has its click count reset.
                    instanceTool.ResetClickCount()
                    instanceTool.CustomizedRecentlyUsed = DefaultableBoolean.[Default]
                Next instanceTool
            Next tool
        End Sub 'ResetUsageData

        Public Sub SaveAsBinary(ByVal stream As Stream, ByVal saveCustomizations As Boolean)
            Me.SaveHelper(stream, True, saveCustomizations)
        End Sub 'SaveAsBinary 

        Public Sub SaveAsBinary(ByVal filename As String, ByVal saveCustomizations As Boolean)
            Dim file As New FileStream(filename, FileMode.Create, FileAccess.Write)
            Try
                Me.SaveHelper(file, True, saveCustomizations)
            Finally
                ' The file is closed even if saving throws.
                file.Close()
            End Try
        End Sub 'SaveAsBinary 

        Public Sub SaveAsXml(ByVal stream As Stream, ByVal saveCustomizations As Boolean)
            Me.SaveHelper(stream, False, saveCustomizations)
        End Sub 'SaveAsXml

        Public Sub SaveAsXml(ByVal filename As String, ByVal saveCustomizations As Boolean)
            Dim file As New FileStream(filename, FileMode.Create, FileAccess.Write)

            Try
                Me.SaveHelper(file, False, saveCustomizations)
            Finally
                file.Close()
            End Try
        End Sub 'SaveAsXml 

        ' Pass in a point in screen coords
        '
        Public Sub ShowPopup(ByVal popupToolKey As String)
            Me.ShowPopup(popupToolKey, Control.MousePosition, Nothing)
        End Sub 'ShowPopup Overload

        Public Sub ShowPopup(ByVal popupToolKey As String, ByVal screenPoint As Point)
            Me.ShowPopup(popupToolKey, screenPoint, Nothing)
        End Sub 'ShowPopup Overload

        Public Sub ShowPopup(ByVal popupToolKey As String, ByVal owner As Control)
            Me.ShowPopup(popupToolKey, owner, Control.MousePosition)
        End Sub 'ShowPopup Overload

        ' Added owner overload.
        '
        Public Sub ShowPopup(ByVal popupToolKey As String, ByVal owner As Control, ByVal screenPoint As Point)
            ' Without an explicit position, right-aligned menus use Auto and other menus use
            ' Below_LeftAlign.
            Me.ShowPopup(popupToolKey, screenPoint, Nothing, Rectangle.Empty, If(RightAlignedMenusResolved, DropDownPosition.Auto, DropDownPosition.Below_LeftAlign), owner)
        End Sub 'ShowPopup Overload

        Public Sub ShowPopup(ByVal popupToolKey As String, ByVal screenPoint As Point, ByVal sourceControl As Control)
            ' We should pass an empty rectangle here. Dropdown manager will 
            ' take care of inserting the current mouse pos in the exclusion rect.
            ' 
            Me.ShowPopup(popupToolKey, screenPoint, sourceControl, System.Drawing.Rectangle.Empty, If(RightAlignedMenusResolved, DropDownPosition.Auto, DropDownPosition.Below_LeftAlign), Nothing)
        End Sub 'ShowPopup Overload

        Friend Sub ShowPopupHelper(ByVal popupTool As PopupToolBase, ByVal screenPoint As Point, ByVal exclusionRect As Rectangle, ByVal dropdownPosition As DropDownPosition, ByVal sourceControl As Control, ByVal owner As Control)

            ShowPopupHelper(popupTool, screenPoint, exclusionRect, dropdownPosition, sourceControl, owner, RightAlignedMenusResolved)

        End Sub 'ShowPopupHelper

        ''' <summary>
        ''' Order matters here. Capture is cleared, edit mode is exited and the active tool is reset
        ''' before the owning MDI child is activated and the popup drops down.
        ''' </summary>
        Friend Sub ShowPopupHelper(ByVal popupTool As PopupToolBase, ByVal screenPoint As Point, ByVal exclusionRect As Rectangle, ByVal dropdownPosition As DropDownPosition, ByVal sourceControl As Control, ByVal owner As Control, ByVal alignRight As Boolean)

            ' Set the toolbarWithCapture to null so we don't show a dropdown
            ' when clicking the escape key
            '
            Me._toolbarWithCapture = Nothing

            ' Ensure that we exit the inplace edit mode before showing the
            ' popup.
            '
            Me.ForceExitEditMode()

            ' If the combo drop down is open, exit out of its edit area.
            '
            Me.InternalSetActiveTool(Nothing, False, True)

            Dim owningForm As Form = Nothing

            ' Use the owner or sourceControl to find the form that should be
            ' activated.
            ' 
            If Not sourceControl Is Nothing Then
                owningForm = Me.FindFormHelper(sourceControl)
            Else
                owningForm = Me.FindFormHelper(owner)
            End If

            ' The MDI child is activated even when the popup tool turns out to be hidden by the
            ' merge and nothing is shown.
            If Not owningForm Is Nothing AndAlso owningForm.IsMdiChild Then
                owningForm.Activate()
            End If

            If popupTool.IsHiddenByMdiMerge Then Return

            ' Owner fallback order: the parent manager's container when merged, then
            ' DockWithinContainer, then sourceControl. If all are Nothing, an
            ' InvalidOperationException is thrown.
            If owner Is Nothing Then
                ' Valid owner in case of merge is the manager of the parent container.
                ' Do not bother with the active mdi child manager because an mdi child
                ' can not be a parent of an mdi child.
                ' 
                ' ----------------------------------------------------------------
                If Not Me.MdiParentManager Is Nothing AndAlso Me.IsMdiMerged Then
                    owner = Me.MdiParentManager.DockWithinContainer
                Else
                    ' ----------------------------------------------------------------

                    owner = Me.DockWithinContainer

                End If

                ' Sometimes the DockWithinContainer may be null.
                ' 
                If owner Is Nothing Then
                    owner = sourceControl
                End If

                If owner Is Nothing Then
                    Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_120"))
                End If
            End If

            ' The exclusion rect needs to include the given screenpoint and it should be at
            ' least 1x1 in size.
            '
            Dim _exclusionRect As Rectangle
            If exclusionRect.IsEmpty Then

                ' An empty exclusionRect becomes a 1x1 rectangle whose right and bottom edges
                ' touch the screen point. For example, point (100, 50) gives Rectangle(99, 49, 1,
                ' 1), with Right = 100 and Bottom = 50.
                _exclusionRect = New Rectangle(screenPoint.X - 1, screenPoint.Y - 1, 1, 1)
            Else
                _exclusionRect = exclusionRect
            End If

            popupTool.DropDown(owner, screenPoint, _exclusionRect, dropdownPosition, False, False, alignRight, True, sourceControl)
        End Sub 'ShowPopupHelper


        ' ------------------------------------------------------------------------------------
        Public Sub ShowPopup(ByVal popupToolKey As String, ByVal screenPoint As Point, ByVal sourceControl As Control, ByVal exclusionRect As Rectangle, ByVal dropdownPosition As DropDownPosition)
            Me.ShowPopup(popupToolKey, screenPoint, sourceControl, exclusionRect, dropdownPosition, Nothing)
        End Sub

        Public Sub ShowPopup(ByVal popupToolKey As String, ByVal screenPoint As Point, ByVal sourceControl As Control, ByVal exclusionRect As Rectangle, ByVal dropdownPosition As DropDownPosition, ByVal owner As Control)
            Me.ShowPopup(popupToolKey, screenPoint, sourceControl, exclusionRect, dropdownPosition, owner, Me.RightAlignedMenusResolved)
        End Sub
        ' ------------------------------------------------------------------------------------


        ' Added another ShowPopup overload that takes in alignRight parameter.
        ' 
        ' ------------------------------------------------------------------------------------
        Public Sub ShowPopup(ByVal popupToolKey As String, ByVal screenPoint As Point, ByVal sourceControl As Control, ByVal exclusionRect As Rectangle, ByVal dropdownPosition As DropDownPosition, ByVal owner As Control, ByVal alignRight As Boolean)
            ' If this is a merged toolbar that is merged into another toolbar manager,
            ' then forward the call to the parent manager because the popup will be
            ' parented onto the parent container.
            ' 
            If Not Me.MdiParentManager Is Nothing AndAlso Me.IsMdiMerged Then
                Me.MdiParentManager.ShowPopup(popupToolKey, screenPoint, sourceControl, exclusionRect, dropdownPosition, owner, alignRight)
                Return
            End If
            ' Check the toolbar manager's Tools first.
            ' NOTE: Do not use the Tools collection indexer because it creates an instance
            ' of the tool which we don't need here.
            ' 
            ' ----------------------------------------------------------------------------
            Dim popupTool As ToolBase = Nothing
            Dim toolsIndex As Integer = Me.Tools.IndexOf(popupToolKey)
            If toolsIndex >= 0 Then
                popupTool = Me.Tools(toolsIndex)
            End If

            ' ------------------------------------------------------------------------
            If popupTool Is Nothing OrElse popupTool.PopupTool Is Nothing Then
                If Not Me._mergedTools Is Nothing Then
                    Dim toolKey As String = String.Intern(popupToolKey.ToLower(CultureInfo.CurrentCulture))

                    For i As Integer = 0 To Me._mergedTools.Count - 1
                        Dim curTool As ToolBase = Me._mergedTools(i)

                        ' Matches by reference, not by text. toolKey is interned above, so this
                        ' only finds a tool if KeyLowercaseInterned also returns the interned
                        ' lowercase key. Both sides must be lowercased with the same culture for
                        ' the references to meet.
                        If Object.ReferenceEquals(toolKey, DirectCast(curTool, Infragistics.Shared.IKeyedSubObjectEx).KeyLowercaseInterned) AndAlso Not curTool.PopupTool Is Nothing Then
                            popupTool = curTool
                            Exit For
                        End If
                    Next
                End If
            End If
            ' The two exceptions differ. The first means no tool with this key was found. The
            ' second means a tool was found but has no popup.
            If popupTool Is Nothing Then
                Throw New ArgumentException(SR.GetString("LER_Exception_11", popupToolKey))
            End If
            popupTool.AttachToUnderlyingTool()
            ' ------------------------------------------------------------------------

            Dim popup As PopupToolBase = popupTool.PopupTool

            If popup Is Nothing Then
                Throw New ArgumentException(SR.GetString("LER_Exception_12", popupToolKey))
            End If

            Me.ShowPopupHelper(popup, screenPoint, exclusionRect, dropdownPosition, sourceControl, owner, alignRight)

        End Sub 'ShowPopup Overload

        ' ------------------------------------------------------------------------------------

        Public Sub ShowToolbarListPopup(ByVal screenPoint As Point)
            If Not Me.MdiParentManager Is Nothing AndAlso Me.IsMdiMerged Then
                Me.MdiParentManager.ShowToolbarListPopup(screenPoint)
                Return
            End If

            ' An already open toolbar list is closed first, so this call reopens it instead of
            ' toggling it.
            If Not Me._toolbarListMenuAgent Is Nothing AndAlso Me._toolbarListMenuAgent.IsOpen Then
                Me._toolbarListMenuAgent.CloseDropDown(False)
            End If

            ' Fire an event before the drop down.
            '
            Dim e As New BeforeToolbarListDropdownEventArgs(screenPoint)
            ' The defaults come from the runtime customization options. BeforeToolbarListDropdown
            ' handlers may change them or cancel.
            e.ShowCustomizeMenuItem = Me.IsCustomizeOptionEnabled(RuntimeCustomizationOptions.AllowCustomizeDialog)
            e.ShowLockToolbarsMenuItem = Me.IsCustomizeOptionEnabled(RuntimeCustomizationOptions.AllowToolbarLocking)

            Me.FireEvent(ToolbarEventIds.BeforeToolbarListDropdown, e)
            If e.Cancel Then
                Return
            End If

            'Close all the popups and make sure that the toolbarwithCapture is set to null.
            'This fixes a problem tht happens when you have a toolbar locked and click once to open the
            'toolbarlistdropdown and then clicking once to close it. The toolbarlistdropdown will close
            'and then reopen.
            Me.PopupManager.CloseAllPopups()
            Me.ForceExitEditMode()

            Me._toolbarWithCapture = Nothing

            ' initialize all the toolbars in our list
            '
            Me.ToolbarListMenuAgent.MenuItems.Clear()

            Dim tb As UltraToolbar
            For Each tb In Me.Toolbars

                ' The main menu bar, toolbars excluded from the list, toolbars that cannot be
                ' hidden and toolbars hidden by the merge are not listed.
                If tb.IsMainMenuBar OrElse Not tb.ShowInToolbarList OrElse Not tb.SettingsResolved.AllowHidingResolved OrElse tb.IsHiddenByMdiMerge Then Continue For

                Dim m As New ToolbarListMenuItem(tb)

                ' add it to our collection
                '
                Me._toolbarListMenuAgent.MenuItems.Add(m)
            Next tb

            ' Added support for including the Customize dialog to the toolbarlist menu.
            '
            Dim lastPfd As Boolean = True

            ' Add the option to the toolbar list dropdown to lock bars. We 
            ' will also include the customize menu just as we are doing for
            ' context menu.
            ' 
            ' --------------------------------------------------------------------
            If e.ShowLockToolbarsMenuItem Then

                ' Add a menu item for locking the toolbars.
                '
                Dim lock As New LockToolbarsMenuItem(Me._toolbarListMenuAgent, lastPfd)
                lastPfd = False
                Me._toolbarListMenuAgent.MenuItems.Add(lock)

            End If

            If e.ShowCustomizeMenuItem Then
                Dim customizeMenuItem As New CustomizeMenuItem(Me._toolbarListMenuAgent, lastPfd)

                Me._toolbarListMenuAgent.MenuItems.Add(customizeMenuItem)
            End If

            ' --------------------------------------------------------------------

            Me._toolbarListMenuAgent.DropDown(Me.DockWithinContainer, screenPoint, If(RightAlignedMenusResolved, New Rectangle(screenPoint.X, screenPoint.Y, 1, 1), New Rectangle(screenPoint.X - 1, screenPoint.Y - 1, 1, 1)), If(RightAlignedMenusResolved, DropDownPosition.Auto, DropDownPosition.Below_LeftAlign), False, True, RightAlignedMenusResolved, True)

            ' InternalSetActiveTool won't have any effect if the activeTool is the same
            ' tool for which we are trying to exit the mouse over state. So forcefully
            ' set the activeTool to null and exit the tool's mouse over state.
            ' 
            ' ----------------------------------------------------------------------------
            If Not Me._activeTool Is Nothing Then
                Dim toolUI As UIElement = Me._activeTool.UIElement
                Me.InternalSetActiveTool(Nothing, False, True)
                If Not toolUI Is Nothing Then
                    Dim toolButtonUI As ButtonToolUIElement = TryCast(toolUI, ButtonToolUIElement)
                    If toolButtonUI Is Nothing Then
                        ' The tool's element may wrap its button element, so a descendant is
                        ' searched when the element itself is not a button.
                        toolButtonUI = TryCast(toolUI.GetDescendant(GetType(ButtonToolUIElement)), ButtonToolUIElement)
                    End If

                    ' Clear the mouse over state if popping up toolbar list dropdown
                    ' menu. If toolbar list dropdown menu is popped up from a stretch
                    ' pager button originating in an mdi child then it does not get 
                    ' dismissed until the user moves the mouse on top of the toolbar
                    ' list dropdown menu.
                    ' 
                    If Not toolButtonUI Is Nothing Then
                        toolButtonUI.ClearMouseOver()
                    End If

                End If
            End If
            ' ----------------------------------------------------------------------------

            Me.NotifyAccessibilityFocusChange()

        End Sub 'ShowToolbarListPopup

#End Region ' Methods

    End Class

End Namespace 'Infragistics.Win.UltraWinToolbars
