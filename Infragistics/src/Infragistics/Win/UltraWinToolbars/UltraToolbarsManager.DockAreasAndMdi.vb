Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinToolbars

    Partial Public Class UltraToolbarsManager
        Inherits UltraComponentControlManagerBase

#Region "Overrides"

#Region "CreateAccessibilityInstance"

        ''' <summary>
        ''' Creates a new accessibility object for a specified object.
        ''' </summary>
        ''' <param name="relatedObject"></param>
        ''' <returns></returns>
        Protected Friend Overridable Function CreateAccessibilityInstance(ByVal relatedObject As Object) As AccessibleObject
            ' ToolBase and UltraToolbar return the AccessibleObject exposed by their wrapper,
            ' while a dock area returns the DockAreaAccessibleObject itself. Any other type gives
            ' Nothing.
            If TypeOf relatedObject Is ToolBase Then
                Return New ToolBase.ToolAccessibleObject(TryCast(relatedObject, ToolBase)).AccessibleObject
            End If

            If TypeOf relatedObject Is UltraToolbar Then
                Return New UltraToolbar.ToolbarAccessibleObject(TryCast(relatedObject, UltraToolbar)).AccessibleObject
            End If

            If TypeOf relatedObject Is UltraToolbarsDockArea Then
                Return New UltraToolbarsManager.DockAreaAccessibleObject(TryCast(relatedObject, UltraToolbarsDockArea))
            End If

            Return Nothing
        End Function

#End Region ' CreateAccessibilityInstance

#Region "SerializationHelper"

        ''' <summary>
        ''' Helper method to serialize this object. To be used by serializing code.
        ''' </summary>
        ''' <param name="info">Serialization information object</param>
        ''' <param name="context">Streaming context</param>
        Protected Friend Overridable Sub SerializationHelper(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Each entry is written only when its ShouldSerialize check reports a non-default
            ' value, so saved data omits defaults. The key strings are the entry names in the
            ' saved data, so renaming one changes the stored format.
            If Me.ShouldSerializeAppearance() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Appearance", appearanceHolder)
            End If

            If Me.ShouldSerializeAppearances() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Appearances", _appearances)
            End If

            If Me.ShouldSerializeDockAreaAppearance() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "DockAreaAppearance", dockAreaAppearanceHolder)
            End If

            If Me.ShouldSerializeDockAreaVerticalAppearance() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "DockAreaVerticalAppearance", dockAreaVerticalAppearanceHolder)
            End If

            If Me.ShouldSerializeAlwaysShowFullMenus() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AlwaysShowFullMenus", _alwaysShowFullMenus)
            End If

            If Me.ShouldSerializeFloatingToolbarFadeDelay() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "FloatingToolbarFadeDelay", _floatingToolbarFadeDelay)
            End If

            If Me.ShouldSerializeImageTransparentColor() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ImageTransparentColor", _imageTransparentColor)
            End If

            If Me.ShouldSerializeLockToolbars() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "LockToolbars", _lockToolbars)
            End If

            If Me.ShouldSerializeMdiMergeable() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "MdiMergeable", _mdiMergeable)
            End If

            If Me.ShouldSerializeMenuAnimationStyle() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "MenuAnimationStyle", Me._menuAnimationStyle)
            End If

            If Me.ShouldSerializeMenuSettings() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "MenuSettings", Me._menuSettings)
            End If

            If Me.ShouldSerializeMergedTools() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "MergedTools", Me._mergedTools)
            End If

            If Me.ShouldSerializeOptionSets() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "OptionSets", _optionSets)
            End If

            ' Compared directly with Default rather than through a ShouldSerialize method, so an
            ' absent entry stands for Default.
            If Me._rightAlignedMenus <> DefaultableBoolean.Default Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "RightAlignedMenus", Me._rightAlignedMenus)
            End If

            If Me.ShouldSerializeShowFontNamesInFont() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ShowFontNamesInFont", _showFontNamesInFont)
            End If

            If Me.ShouldSerializeShowFullMenusDelay() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ShowFullMenusDelay", _showFullMenusDelay)
            End If

            If Me.ShouldSerializeShowMenuShadows() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ShowMenuShadows", _showMenuShadows)
            End If

            If Me.ShouldSerializeShowQuickCustomizeButton() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ShowQuickCustomizeButton", _showQuickCustomizeButton)
            End If

            If Me.ShouldSerializeShowShortcutsInToolTips() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ShowShortcutsInToolTips", _showShortcutsInToolTips)
            End If

            If Me.ShouldSerializeShowToolTips() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ShowToolTips", _showToolTips)
            End If

            If Me.ShouldSerializeStyle() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Style", _style)
            End If

            If Me.ShouldSerializeToolbars() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Toolbars", Me._toolbars)
            End If

            If Me.ShouldSerializeTools() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Tools", _tools)
            End If

            If Me.ShouldSerializeUseLargeImagesOnMenu() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "UseLargeImagesOnMenu", _useLargeImagesOnMenu)
            End If

            If Me.ShouldSerializeUseLargeImagesOnToolbar() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "UseLargeImagesOnToolbar", _useLargeImagesOnToolbar)
            End If

            ' Omitted when the value is All, so an absent entry stands for All.
            If Me.RuntimeCustomizationOptions <> Infragistics.Win.UltraWinToolbars.RuntimeCustomizationOptions.All Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "RuntimeCustomizationOptions", Me._runtimeCustomizationOptions)
            End If
        End Sub

#End Region ' SerializationHelper

#End Region ' Overrides

#Region "Infrastructure"

#Region "CustomizeDialog"
        ''' <summary>
        ''' Picks the dialog by what the grant set allows. CustomizeDialogEx is used when
        ''' UnmanagedCode can be demanded, and the plain CustomizeDialog when only
        ''' SafeTopLevelWindows UI permission is available. When neither is available the result is
        ''' Nothing, so callers must handle a Nothing result.
        ''' </summary>
        Private Function CreateCustomizeDialog() As CustomizeDialog
            ' This security demand is here to make this code consistent with CustomizeDialog.ResetButtonPopulate()
            '
            Dim securityPermission As New System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)

            ' Demand security. GrantSet should contain UnmanagedCode for non-ActiveX & non-browser based
            ' hosted controls
            '
            Try
                securityPermission.Assert()
                securityPermission.Demand()
            Catch
                ' Just return null if grantset doesn't contain the needed permissions.
                '
                System.Security.CodeAccessPermission.RevertAssert()
                ' UnmanagedCode was refused, so only safe top-level window access is tried before
                ' giving up.
                Dim uiPerms As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.SafeTopLevelWindows)

                Try
                    uiPerms.Assert()
                    uiPerms.Demand()
                Catch
                    Return Nothing
                End Try

                ' Instantiate and return a CustomizeDialog object.
                Return New CustomizeDialog(Me, MyBase.DesignMode)
            End Try

            Return Me.CreateCustomizeDialogEx()
        End Function

        Private Function CreateCustomizeDialogEx() As CustomizeDialog
            Return New CustomizeDialogEx(Me, MyBase.DesignMode)
        End Function

#End Region ' CustomizeDialog

#End Region ' Infrastructure

#Region "Base class overrides"

#Region "virtualOnBeginInit"

        ''' <summary>
        ''' Virtual method called when initialization officially begins
        ''' </summary>
        Protected Overridable Sub OnBeginInit()
        End Sub
#End Region ' virtualOnBeginInit

#Region "virtualOnEndInit"

        ''' <summary>
        ''' Virtual method called when initialization officially ends
        ''' </summary>
        Protected Overridable Sub OnEndInit()
        End Sub
#End Region ' virtualOnEndInit

#End Region ' Base class overrides

#Region "Methods"

#Region "AddMessageFilter"
        ''' <summary>
        ''' Registers with MessageFilterManager at most once, and never at design time or during
        ''' initialization. The flag is set only after AddManager returns, so if that call throws,
        ''' the flag stays False and a later call tries again.
        ''' </summary>
        Friend Sub AddMessageFilter()
            If Not messageFilterActive AndAlso Not MyBase.DesignMode AndAlso Not Me.Initializing Then
                Try
                    Dim securityPermission As New System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)
                    securityPermission.Assert()

                    UltraToolbarsManager.MessageFilterManager.AddManager(Me)
                    messageFilterActive = True

                    System.Security.CodeAccessPermission.RevertAssert()
                Catch
                End Try
            End If
        End Sub
#End Region ' AddMessageFilter

#Region "AddToolbarsToDockArea"

        ''' <summary>
        ''' Only visible toolbars whose DockedPosition equals targetDockArea are added. Floating
        ''' toolbars are added in collection order. Docked ones are first sorted with
        ''' ToolbarDockPositionComparer so they are added in dock position order.
        ''' </summary>
        Private Sub AddToolbarsToDockArea(ByVal targetDockArea As DockedPosition)
            Dim tempList As ArrayList = Nothing

            ' Initialize the dock area with any toolbars parented to it through
            ' serialization. This should only happen on Floating docking areas.
            '
            For Each toolbar As UltraToolbar In Me.Toolbars
                If toolbar.VisibleResolved AndAlso toolbar.DockedPosition = targetDockArea Then
                    If targetDockArea = DockedPosition.Floating Then
                        ' Add it to the dock area.
                        '
                        Me.AddToolbarToDockArea(toolbar)

                        ' Make the dock position permanent.
                        '
                        toolbar.SaveDockedPosition()
                    Else
                        If tempList Is Nothing Then
                            tempList = New ArrayList(Me.Toolbars.Count)
                        End If

                        tempList.Add(toolbar)
                    End If
                End If
            Next

            ' A floating target, or no matching docked toolbars, ends here.
            If tempList Is Nothing OrElse tempList.Count < 1 Then
                Return
            End If

            If tempList.Count > 1 Then
                tempList.Sort(New UltraToolbar.ToolbarDockPositionComparer())
            End If

            For Each toolbar As UltraToolbar In tempList
                ' first ensure that there are dock areas for the appropriate rows
                Me.AddToolbarToDockArea(toolbar)

                ' Then resave
                toolbar.SaveDockedPosition()
            Next
        End Sub

#End Region ' AddToolbarsToDockArea

#Region "CheckForFillControl"
        ''' <summary>
        ''' Runs only in design mode, after initialization and with a designer host. MDI containers
        ''' and containers that already have a Dock = Fill child are skipped. Otherwise the user is
        ''' asked, with Yes as the default button, whether to create the fill panel.
        ''' </summary>
        Private Sub CheckForFillControl(ByVal containerControl As Control)
            If Not MyBase.DesignMode OrElse Not Me.Initialized Then
                Return
            End If

            Dim host As IDesignerHost = Me.DesignerHost

            If host Is Nothing Then
                Return
            End If

#Region "Check for mdi parent."

            Dim containerForm As Form = TryCast(containerControl, Form)

            If containerForm IsNot Nothing AndAlso containerForm.IsMdiContainer Then
                Return
            End If

#End Region ' Check for mdi parent.

            ' If the specified parent has a control with Dock = Fill, then we
            ' don't need to create a fill panel.
            '
            For Each ctl As Control In containerControl.Controls
                If ctl.Dock = DockStyle.Fill Then
                    Return
                End If
            Next

            Dim message As String

            If containerForm IsNot Nothing Then
                message = SR.GetString("CreateFillPanelMessageTextForForms", New Object() {containerForm.Name})
            Else
                message = SR.GetString("CreateFillPanelMessageTextForControls", New Object() {containerControl.Name})
            End If

            Dim dlgResult As DialogResult = MessageBox.Show(message, SR.GetString("CreateFillPanelMessageTitle"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

            If dlgResult = DialogResult.No Then
                Return
            End If

            Dim panelName As String = containerControl.Name & "_Fill_Panel"

            Dim fillPanel As Panel = Nothing

            ' Keep trying to create a panel.
            '
            Dim counter As Integer = 0
            ' At most ten attempts are made. After each failure from CreateComponent the attempt
            ' number is appended to the name, and the suffixes accumulate. For a container named
            ' Form1 the tries are Form1_Fill_Panel, then Form1_Fill_Panel_1, then
            ' Form1_Fill_Panel_1_2, and so on. If all ten fail, fillPanel stays Nothing and the
            ' container is left unchanged.
            Do While fillPanel Is Nothing
                Try
                    counter += 1

                    fillPanel = TryCast(host.CreateComponent(GetType(Panel), panelName), Panel)
                Catch ex As Exception
                    If counter > 9 Then
                        ' Bail out. We weren't successful.
                        '
                        Exit Do
                    End If

                    panelName &= "_" & counter.ToString()
                End Try
            Loop

            ' Reset the size of the panel to that of the containers client rect and 
            ' then suspend and resume after the panel has been added so that the 
            ' control and its children get resized if neccessary.
            If fillPanel IsNot Nothing Then
                fillPanel.Size = containerControl.ClientRectangle.Size

                containerControl.SuspendLayout()

                Try
                    ' Move the controls that are not docking areas into the fill panel.
                    '
                    Dim dockNoneControls As Control() = New Control(containerControl.Controls.Count - 1) {}
                    Dim dockNoneCount As Integer = 0
                    For Each controlTmp As Control In containerControl.Controls
                        If controlTmp.Dock = DockStyle.None OrElse Not (TypeOf controlTmp Is Infragistics.Win.UltraWinDock.IDockingArea) Then
                            If Infragistics.Win.UltraWinDock.DockingAreaManager.GetPriorityLevel(controlTmp) = 0 Then
                                dockNoneControls(dockNoneCount) = controlTmp
                                dockNoneCount += 1
                            End If
                        End If
                    Next

                    If dockNoneCount > 0 Then
                        For i As Integer = 0 To dockNoneCount - 1
                            containerControl.Controls.Remove(dockNoneControls(i))
                            fillPanel.Controls.Add(dockNoneControls(i))
                            dockNoneControls(i).Parent = fillPanel
                        Next
                    End If

                    fillPanel.Visible = True
                    fillPanel.Dock = DockStyle.Fill
                    fillPanel.Enabled = containerControl.Enabled
                    fillPanel.Cursor = containerControl.Cursor
                    fillPanel.ContextMenu = containerControl.ContextMenu

                    ' The background image moves to the panel, since the panel now covers the
                    ' container's client area.
                    fillPanel.BackgroundImage = containerControl.BackgroundImage
                    containerControl.BackgroundImage = Nothing

                    ' When the ScrollableControl.AutoScroll = true and AutoScroll[Min]Size,Margin,Position properties
                    ' are not initialized, then the newly added control will have its Size set to (0,0) and then it gets
                    ' resets to the correct size thereby causing flicker on the form.
                    '
                    Dim parentControl As ScrollableControl = TryCast(containerControl, ScrollableControl)
                    If parentControl IsNot Nothing Then
                        fillPanel.AutoScroll = parentControl.AutoScroll
                        fillPanel.AutoScrollMargin = parentControl.AutoScrollMargin
                        fillPanel.AutoScrollMinSize = parentControl.AutoScrollMinSize
                        fillPanel.AutoScrollPosition = parentControl.AutoScrollPosition

                        parentControl.AutoScroll = False
                    End If

                    ' BringToFront puts the fill panel at the front of the z-order. Windows Forms
                    ' docks controls from the back of the z-order forward, so the fill panel gets
                    ' the space left over by the other docked controls.
                    containerControl.Controls.Add(fillPanel)
                    fillPanel.BringToFront()
                Finally
                    containerControl.ResumeLayout(True)
                End Try
            End If
        End Sub
#End Region ' CheckForFillControl

#Region "CheckIfMdiClientSubclasserNeeded"

        ''' <summary>
        ''' The subclassers are wanted only for the MDI container form that is DockWithinContainer,
        ''' with its handle created and not disposed, and never at design time. The two early
        ''' returns cover the states that already match: none wanted and none present, or wanted and
        ''' already present.
        ''' </summary>
        Private Sub CheckIfMdiClientSubclasserNeeded(ByVal form As Form)
            Dim createNewSubClasser As Boolean = False

            If form IsNot Nothing AndAlso
                form Is Me._dockWithinContainer AndAlso
                form.IsMdiContainer AndAlso
                Not form.Disposing AndAlso
                Not form.IsDisposed AndAlso
                form.IsHandleCreated AndAlso
                Not MyBase.DesignMode Then
                createNewSubClasser = True
            End If

            If Not createNewSubClasser AndAlso Me._mdiClientSubClasser Is Nothing Then
                Return
            End If

            If createNewSubClasser AndAlso Me._mdiClientSubClasser IsNot Nothing Then
                Return
            End If

            ' First check to see if we have UnmanagedCode permission.
            '
            Try
                Dim permissionSet As New System.Security.PermissionSet(CType(Nothing, System.Security.PermissionSet))

                permissionSet.AddPermission(New System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode))
                permissionSet.AddPermission(New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.SafeTopLevelWindows))

                ' UnmanagedCode and SafeTopLevelWindows are asserted together around creating or
                ' deactivating the subclassers. Any exception, including a refused assert, is
                ' swallowed.
                permissionSet.Assert()

                If Not createNewSubClasser Then
                    Me.DeactivateMdiSubClassers()
                Else
                    Me.CreateMdiSubClassers(form)
                End If

                System.Security.CodeAccessPermission.RevertAssert()
                System.Security.CodeAccessPermission.RevertAssert()
            Catch
            End Try
        End Sub

#End Region ' CheckIfMdiClientSubclasserNeeded

#Region "CheckMdiChildWindowState"
        ''' <summary>
        ''' Hides the MDI parent's native menu while the active child is maximized and puts it back
        ''' otherwise. Work is done only when the child's window state differs from the last one
        ''' cached, so repeated calls are cheap.
        ''' </summary>
        Private Sub CheckMdiChildWindowState()
            ' Get the active form and if it is null then exit the function,
            ' restoring any original menus that may be in place.
            '
            Dim activeMDIChild As Form = Me.ActiveMdiChildForm

            If activeMDIChild Is Nothing OrElse Me.MainMenuBar Is Nothing Then
                Me.RestoreMenus()
                Return
            End If

            ' If the mdi child window state hasn't changed since we last checked, then
            ' exit the function.
            '
            If activeMDIChild.WindowState = Me.cachedMdiChildWindowState Then
                Return
            End If

            ' Otherwise, save off the new window state.
            '
            Me.cachedMdiChildWindowState = activeMDIChild.WindowState

            If activeMDIChild.WindowState <> FormWindowState.Maximized Then
                Me.RestoreMenus()

                ' Save the window state again after RestoreMenus, which resets it.
                '
                Me.cachedMdiChildWindowState = activeMDIChild.WindowState
            Else
                Try
                    Dim securityPermission As New System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)

                    securityPermission.Assert()

                    ' Obtain a reference to the system menu of the maximized MDI child.
                    '
                    Dim systemMenuHandle As IntPtr = NativeWindowMethods.GetSystemMenuApi(activeMDIChild.Handle, False)

                    If systemMenuHandle <> IntPtr.Zero Then
                        Me.InitializeSystemMenu(systemMenuHandle)
                    End If

                    ' Get a reference to the mainMenu of the MDI parent so that we
                    ' can later remove it.
                    '
                    Dim parentForm As Form = Me.FindForm()

                    ' Only get/set the menu api if the mdiparent's handle has been created
                    '
                    If parentForm.Handle <> IntPtr.Zero Then
                        ' The parent's menu handle is kept in cachedParentMenu so RestoreMenus can
                        ' reattach it. The menu is detached only when the parent has one.
                        Me.cachedParentMenu = NativeWindowMethods.GetMenuApi(parentForm.Handle)

                        If Me.cachedParentMenu <> IntPtr.Zero Then
                            ' Turn off redrawing (WM_SETREDRAW) while the menu is removed.
                            If Not Me.processingSysCommand Then
                                NativeWindowMethods.SendMessageApi(parentForm.Handle, 11, NativeWindowMethods.FALSE, IntPtr.Zero)
                            End If

                            NativeWindowMethods.SetMenuApi(parentForm.Handle, IntPtr.Zero)

                            ' While a system command is being processed, redraw is neither
                            ' suspended nor forced here.
                            If Not Me.processingSysCommand Then
                                NativeWindowMethods.SendMessageApi(parentForm.Handle, 11, NativeWindowMethods.TRUE, IntPtr.Zero)

                                NativeWindowMethods.RedrawWindowApi(parentForm.Handle,
                                    IntPtr.Zero,
                                    IntPtr.Zero,
                                    1671UI)
                            End If
                        End If
                    End If
                Catch
                End Try
            End If
        End Sub
#End Region ' CheckMdiChildWindowState

#Region "CreateMdiSubClassers"
        ''' <summary>
        ''' The parent subclasser is created only once a client subclasser exists, so a form without
        ''' an MdiClient child gets neither. Only the first MdiClient found is used.
        ''' </summary>
        Private Sub CreateMdiSubClassers(ByVal form As Form)
            If Me._mdiClientSubClasser Is Nothing Then
                ' Find the mdiClient that is a child of the mdi parent.
                '
                For Each control As Control In form.Controls
                    Dim mClient As MdiClient = TryCast(control, MdiClient)

                    If mClient IsNot Nothing Then
                        Me._mdiClientSubClasser = New UltraToolbarsManager.MdiClientSubClasser(Me, mClient.Handle)
                        Exit For
                    End If
                Next
            End If

            ' Next, hook up to the mdi parent so that when mdi children are closed
            ' we can check to see if the ActiveMdiChild is still maximized, and if not
            ' we restore the previouly hidden menus.
            '
            If Me._mdiClientSubClasser IsNot Nothing AndAlso Me._mdiParentSubClasser Is Nothing Then
                Me._mdiParentSubClasser = New UltraToolbarsManager.MdiParentSubClasser(Me, form.Handle)
            End If
        End Sub

#End Region ' CreateMdiSubClassers

#Region "DeactivateMdiSubClassers"
        ''' <summary>
        ''' Each field is cleared before Deactivate is called, so code running during deactivation
        ''' already finds no subclasser.
        ''' </summary>
        Private Sub DeactivateMdiSubClassers()
            Dim clientSubClasser As UltraToolbarsManager.MdiClientSubClasser = TryCast(Me._mdiClientSubClasser, UltraToolbarsManager.MdiClientSubClasser)

            If clientSubClasser IsNot Nothing Then
                Me._mdiClientSubClasser = Nothing
                clientSubClasser.Deactivate()
            End If

            Dim parentSubClasser As UltraToolbarsManager.MdiParentSubClasser = TryCast(Me._mdiParentSubClasser, UltraToolbarsManager.MdiParentSubClasser)

            If parentSubClasser IsNot Nothing Then
                Me._mdiParentSubClasser = Nothing
                parentSubClasser.Deactivate()
            End If
        End Sub
#End Region ' DeactivateMdiSubClassers

#Region "CreateDockingAreas"
        ''' <summary>
        ''' Creates the four dock areas in the order Left, Right, Top, Bottom. Under a designer host
        ''' they come from CreateComponent so they are named components. For a form named Form1, the
        ''' left one is "_Form1" followed by DOCK_AREA_NAME_SUFFIX and "Left". Without a host they
        ''' are plain instances.
        ''' </summary>
        Private Sub CreateDockingAreas(ByVal control As Control)
            Dim host As IDesignerHost = Me.DesignerHost
            Dim newDockAreas(3) As UltraToolbarsDockArea
            Dim namePrefix As String = "_" & control.Name & DOCK_AREA_NAME_SUFFIX

            If host IsNot Nothing Then
                newDockAreas(0) = TryCast(host.CreateComponent(GetType(UltraToolbarsDockArea), namePrefix & "Left"), UltraToolbarsDockArea)
            Else
                newDockAreas(0) = New UltraToolbarsDockArea()
            End If
            newDockAreas(0).Initialize(DockedPosition.Left)
            newDockAreas(0).ToolbarsManager = Me

            If host IsNot Nothing Then
                newDockAreas(1) = TryCast(host.CreateComponent(GetType(UltraToolbarsDockArea), namePrefix & "Right"), UltraToolbarsDockArea)
            Else
                newDockAreas(1) = New UltraToolbarsDockArea()
            End If
            newDockAreas(1).Initialize(DockedPosition.Right)
            newDockAreas(1).ToolbarsManager = Me

            If host IsNot Nothing Then
                newDockAreas(2) = TryCast(host.CreateComponent(GetType(UltraToolbarsDockArea), namePrefix & "Top"), UltraToolbarsDockArea)
            Else
                newDockAreas(2) = New UltraToolbarsDockArea()
            End If
            newDockAreas(2).Initialize(DockedPosition.Top)
            newDockAreas(2).ToolbarsManager = Me

            If host IsNot Nothing Then
                newDockAreas(3) = TryCast(host.CreateComponent(GetType(UltraToolbarsDockArea), namePrefix & "Bottom"), UltraToolbarsDockArea)
            Else
                newDockAreas(3) = New UltraToolbarsDockArea()
            End If
            newDockAreas(3).Initialize(DockedPosition.Bottom)
            newDockAreas(3).ToolbarsManager = Me

            control.Controls.AddRange(newDockAreas)
        End Sub
#End Region ' CreateDockingAreas

#Region "ClearBitmapCache"

        ''' <summary>
        ''' Slots 0 through 42 are walked, so cachedBitmaps and cachedBitmapStreams must each hold
        ''' at least 43 entries. When not disposing, the caption button bitmaps and the default form
        ''' bitmap are kept. On disposal every slot is released.
        ''' </summary>
        Private Sub ClearBitmapCache(ByVal disposing As Boolean)
            For i As Integer = 0 To 42
                If Not disposing Then
                    Dim index As CachedBitmapIndex = CType(i, CachedBitmapIndex)

                    Select Case index
                        Case CachedBitmapIndex.CloseWindow,
                             CachedBitmapIndex.RestoreWindow,
                             CachedBitmapIndex.MinimizeWindow,
                             CachedBitmapIndex.MaximizeWindow,
                             CachedBitmapIndex.DefaultForm
                            Continue For
                    End Select
                End If

                ' clear/dispose bitmaps & streams
                '
                If Me.cachedBitmaps(i) IsNot Nothing Then
                    Me.cachedBitmaps(i).Dispose()
                    Me.cachedBitmaps(i) = Nothing
                End If
                If Me.cachedBitmapStreams(i) IsNot Nothing Then
                    Me.cachedBitmapStreams(i).Close()
                    Me.cachedBitmapStreams(i) = Nothing
                End If
            Next
        End Sub
#End Region ' ClearBitmapCache

#Region "RestoreMenus"
        ''' <summary>
        ''' Reattaches the menu saved by CheckMdiChildWindowState and drops all system menu state.
        ''' It also resets cachedMdiChildWindowState to Normal, so a caller that needs the real
        ''' state must read it again afterwards.
        ''' </summary>
        Friend Sub RestoreMenus()
            ' Restore the previouly saved dropdown menus.
            '
            If Me.cachedParentMenu <> IntPtr.Zero Then
                Try
                    Dim securityPermission As New System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)

                    securityPermission.Assert()

                    NativeWindowMethods.SetMenuApi(CType(Me.FindContainer(), Control).Handle, Me.cachedParentMenu)

                    Me.DirtyChildElements()
                Catch
                End Try

                ' Cleared whether or not SetMenu succeeded, so the saved menu is reattached at
                ' most once.
                Me.cachedParentMenu = IntPtr.Zero
            End If

            ' We no longer need the cached system menu or MDI child window state.
            '
            Me.cachedMdiChildWindowState = FormWindowState.Normal

            If Me.systemMenu IsNot Nothing Then
                Me._systemMenu = Nothing

                ' Only an active tool that comes from the system menu is cleared, because that
                ' menu is being released.
                If Me.ActiveTool IsNot Nothing AndAlso TypeOf Me.ActiveTool.UnderlyingTool Is SystemActionTool Then
                    Me.ActiveTool = Nothing
                End If
            End If

            ' The system menu image is only used by the system menu, so release it too.
            '
            If Me.systemMenuImage IsNot Nothing Then
                Me.systemMenuImage.Dispose()
                Me.systemMenuImage = Nothing
            End If

            If Me.systemMenuImageStream IsNot Nothing Then
                Me.systemMenuImageStream.Close()
                Me.systemMenuImageStream = Nothing
            End If
        End Sub
#End Region ' RestoreMenus

#Region "ResolveMergeType"
        ''' <summary>
        ''' This method combines the the mergetype property of a tool and parent tool in the event either of them is set
        ''' to default in order to decide merge type
        ''' </summary>
        ''' <param name="parentTool">parent tool reference</param>
        ''' <param name="childTool">child tool reference</param>
        ''' <returns>resolved mergetype of both the tools</returns>
        Friend Shared Function ResolveMergeType(ByVal parentTool As ToolBase, ByVal childTool As ToolBase) As MenuMergeType
            ' Use the tool's mergetype or the parent's mergetype.
            '
            Dim mergeType As MenuMergeType

            ' Precedence is the child's own MergeType, then the parent tool's, then the child's
            ' DefaultMergeType. A child left at Default under a parent with a non-Default value
            ' takes the parent's value.
            mergeType = childTool.SharedProps.MergeType

            If mergeType = MenuMergeType.Default Then
                mergeType = parentTool.SharedProps.MergeType
            End If

            If mergeType = MenuMergeType.Default Then
                mergeType = childTool.DefaultMergeType
            End If

            Return mergeType
        End Function
#End Region ' ResolveMergeType

#Region "ShouldSetAppearanceProperty"
        ''' <summary>
        ''' True only when the property is not yet set on appearance and every flag in
        ''' appearanceProperty is present in requestedProps. With a combined appearanceProperty, one
        ''' missing flag gives False.
        ''' </summary>
        Friend Shared Function ShouldSetAppearanceProperty(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal appearanceProperty As AppearancePropFlags) As Boolean
            If appearance.HasPropertyBeenSet(appearanceProperty) Then
                Return False
            End If

            Return (requestedProps And appearanceProperty) = appearanceProperty
        End Function
#End Region ' ShouldSetAppearanceProperty

#Region "ShouldDisplayInsertionPoint"
        ''' <summary>
        ''' An insertion point shows in two cases. The first is when the customize dialog asks for
        ''' one. The second is during a tool drag, when the tool passed in is not the one being
        ''' dragged, the point is outside a no-drop zone and the element belongs to the tool holding
        ''' the insertion point.
        ''' </summary>
        Friend Function ShouldDisplayInsertionPoint(ByVal tool As ToolBase, ByVal element As UIElement) As Boolean
            If Me.Customizing AndAlso Me.CustomizeDialog.ShouldDisplayInsertionPoint(tool, element) Then
                Return True
            End If

            If Me.IsToolBeingDragged() Then
                If tool Is Nothing OrElse Me.ToolBeingDragged IsNot tool Then
                    If Not Me.ToolDragPointInfo.IsOverNoDropZone AndAlso Me.ToolDragPointInfo.VToolContainingInsertionPoint IsNot Nothing Then
                        Return Me.ToolDragPointInfo.VToolContainingInsertionPoint.UIElement Is element
                    End If
                End If
            End If

            Return False
        End Function
#End Region ' ShouldDisplayInsertionPoint

#Region "ShouldScaleImage"
        ''' <summary>
        ''' Used to determine if the image is bieng drawn at an unwanted zoom factor
        ''' </summary>
        ''' <param name="imageSize">Image's native size</param>
        ''' <param name="requiredSize">required size</param>
        ''' <returns>true if the image's current zoom is unwanted</returns>
        Friend Function ShouldScaleImage(ByVal imageSize As Size, ByVal requiredSize As Size) As Boolean
            ' Returns True when the sizes match. It also returns True when a small image is
            ' required and the image is larger than the small size in both dimensions, or when a
            ' large image is required and the image fits within the small size in both dimensions.
            ' For a required small size, an image wider but not taller than the small size gives
            ' False.
            If imageSize = requiredSize Then
                Return True
            End If

            If requiredSize = ImageSizeSmall AndAlso imageSize.Width > ImageSizeSmall.Width AndAlso imageSize.Height > ImageSizeSmall.Height Then
                Return True
            End If

            If requiredSize = ImageSizeLarge AndAlso imageSize.Width <= ImageSizeSmall.Width AndAlso imageSize.Height <= ImageSizeSmall.Height Then
                Return True
            End If

            Return False
        End Function
#End Region ' ShouldScaleImage

#Region "VerifyActiveMdiChildHasChanged"
        ''' <summary>
        ''' Acts only when DockWithinContainer is an MDI container, and a disposed previous child
        ''' counts as none. The window state is rechecked when the same child is still active or
        ''' when no child is active. When a different child has become active, this method does
        ''' nothing.
        ''' </summary>
        Friend Sub VerifyActiveMdiChildHasChanged(ByVal previousActiveMdiChild As Form)
            ' only check the active mdiChild if the dockWithinContainer property is set 
            ' to a Form
            '
            Dim parentForm As Form = TryCast(Me.DockWithinContainer, Form)

            If parentForm IsNot Nothing AndAlso parentForm.IsMdiContainer Then
                Dim activeForm As Form = parentForm.ActiveMdiChild

                ' The previousActiveMdiChild may be disposed, in which case we need to set it
                ' to null
                '
                If previousActiveMdiChild IsNot Nothing Then
                    If previousActiveMdiChild.IsDisposed OrElse previousActiveMdiChild.Disposing Then
                        previousActiveMdiChild = Nothing
                    End If
                End If

                If parentForm.ActiveMdiChild Is previousActiveMdiChild AndAlso previousActiveMdiChild IsNot Nothing Then
                    ' If the parentForm.ActiveMdiChild hasn't changed verify that the MdiChildWindowState is as expected.
                    ' The change in mdi child window state with the same child active in the mdi parent isn't 
                    ' otherwise detected, which would keep the mdi child system menu from being displayed correctly.
                    '
                    Me.CheckMdiChildWindowState()
                    Return
                End If

                If activeForm Is Nothing Then
                    Me.CheckMdiChildWindowState()
                End If
            End If
        End Sub
#End Region ' VerifyActiveMdiChildHasChanged

#Region "VerifyFloatingWindowVisibility"
        Friend Sub VerifyFloatingWindowVisibility(ByVal show As Boolean)
            Me.ShowFloatingWindows(show)
        End Sub
#End Region ' VerifyFloatingWindowVisibility

#Region "DisposeToolTipHelper"

        ' Disposes a tooltip object that's passed into it.
        '
        Private Shared Sub DisposeToolTipHelper(ByVal toolTip As ToolTip)
            If toolTip IsNot Nothing Then
                toolTip.Dispose()
            End If
        End Sub

#End Region ' DisposeToolTipHelper

#Region "ReparentControl"

        ''' <summary>
        ''' A newParent of Nothing hides the control and parks it, invisible, on the form of this
        ''' manager or of the root tool's manager, instead of leaving it without a parent.
        ''' Exceptions are swallowed, so a failed move leaves the control wherever it got to.
        ''' </summary>
        Friend Sub ReparentControl(ByVal control As Control, ByVal newParent As Control, ByVal rootTool As ToolBase)
            ' don't do anything if we're in designmode
            '
            If MyBase.DesignMode Then
                Return
            End If

            If control IsNot Nothing AndAlso control.IsDisposed Then
                Return
            End If

            ' if the newParent is null, then we're hiding the control, otherwise
            ' we're showing it.
            '
            Dim isVisible As Boolean = newParent IsNot Nothing

            ' wrap in a try-catch block since we temporarily assert the UIPermission.
            '
            Try
                Dim _uiPerm As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.SafeTopLevelWindows)

                _uiPerm.Assert()

                Dim oldParent As Control = control.Parent

                ' Don't reparent if the controls parent is already the same as the given new 
                ' parent because that results in controls flickering (visibility changing).
                '
                If oldParent Is newParent Then
                    Return
                End If

                ' if the newParent is not null then we don't want to mess with it's visibility
                ' since that should correctly be setup by the other show/hide code.
                '
                If Not isVisible Then
                    control.Visible = False
                End If

                If oldParent IsNot Nothing Then
                    Dim oldOwnerForm As Form = oldParent.FindForm()

                    If oldOwnerForm IsNot Nothing Then
                        ' Focus is moved off the control, or off any of its children, before
                        ' removal. This keeps the old form from holding a removed control as its
                        ' ActiveControl.
                        If oldOwnerForm.ActiveControl Is control OrElse control.Contains(oldOwnerForm.ActiveControl) Then
                            Try
                                ' Assigning the active control could fail if the control gets
                                ' disposed in the leave events.
                                '
                                oldOwnerForm.ActiveControl = control.Parent
                            Catch
                            End Try
                        End If
                    End If

                    oldParent.Controls.Remove(control)
                End If

                ' The control may have been disposed while being removed from its parent.
                '
                If control IsNot Nothing AndAlso control.IsDisposed Then
                    Return
                End If

                ' ensure the owner form is a window other than this toolwindow
                '
                If Not isVisible Then
                    control.Visible = False

                    If rootTool Is Nothing Then
                        newParent = Me.FindForm()
                    Else
                        newParent = rootTool.UnderlyingTool.ToolbarsManager.FindForm()
                    End If
                End If

                If newParent IsNot Nothing Then
                    ' suspend the layout of the form so screen flash and repositioning
                    ' effects are not seen.
                    '
                    If isVisible Then
                        ' Layout is suspended on the new parent and on its form only when showing.
                        ' They are resumed further down in the reverse order.
                        newParent.SuspendLayout()
                    End If

                    Dim ownerForm As Form = newParent.FindForm()

                    If isVisible AndAlso ownerForm IsNot Nothing Then
                        ownerForm.SuspendLayout()
                    End If

                    ' reset the docked property
                    '
                    control.Dock = DockStyle.None

                    ' create the handle and parent it
                    '
                    If control.IsHandleCreated = False Then
                        ' Reading Handle forces the window handle to exist before the control is
                        ' added to its new parent.
                        Dim junk As IntPtr = control.Handle
                        control.CreateControl()
                    End If

                    newParent.Controls.Add(control)

                    control.Parent = newParent

                    If isVisible Then
                        control.Visible = True
                    End If

                    If TypeOf control Is TreeView Then
                        NativeWindowMethods.ResetTreeTooltips(TryCast(control, TreeView))
                    End If

                    ' And reset its tooltips again now that it has been properly parented
                    If TypeOf control Is TreeView Then
                        NativeWindowMethods.ResetTreeTooltips(TryCast(control, TreeView))
                    End If

                    If isVisible Then
                        ' The pager content control needs a layout pass when its layout is resumed.
                        '
                        Dim performLayout As Boolean = TypeOf newParent Is Infragistics.Win.Pager.UltraPagerContentControl

                        newParent.ResumeLayout(performLayout)

                        If ownerForm IsNot Nothing Then
                            ownerForm.ResumeLayout(False)

                            ' Activate the owner form so the control's focus and position in the Z-order
                            ' get reset properly, but only when the toolbar is not being dragged.
                            '
                            If Me.toolbarBeingDragged Is Nothing AndAlso Me.ShouldActivateToolControlAndForm(rootTool) Then
                                ownerForm.Activate()
                            End If
                        End If
                    End If
                Else
                    control.Parent = Nothing
                End If
            Catch
            End Try
        End Sub

#End Region ' ReparentControl

#Region "RepositionToolbar"

        Friend Sub RepositionToolbar(ByVal toolbar As UltraToolbar,
            ByVal newDockPosition As DockedPosition,
            ByVal newDockRow As Integer,
            ByVal newDockColumn As Integer,
            ByVal exclusiveOnRow As Boolean)
            ' Adding toolbar to dock area can result in that toolbar getting
            ' shifted off screen during the call to verify dock positions. Therefore
            ' instead of letting it verify dock positions, simply change the docked
            ' position and row/column fields which will restore dock position when
            ' it's later added.
            '
            If newDockPosition <> toolbar.DockedPosition Then
                ' Row and column are stored before DockedPosition is assigned, so the position
                ' change already sees the target row and column.
                toolbar.InternalSetDockedRow(newDockRow)
                toolbar.InternalSetDockedColumn(newDockColumn)

                toolbar.DockedPosition = newDockPosition
            Else
                ' A move within the same dock position needs the dock areas to hold their toolbars
                ' already. Until then the call is ignored.
                If Not Me.dockAreaToolbarsInitialized Then
                    Return
                End If

                ' exit if floating
                '
                If toolbar.DockedPosition = DockedPosition.Floating Then
                    Return
                End If

                ' dockAreas is indexed by the DockedPosition value, so each non-floating position
                ' must map onto its array slot.
                Dim dockArea As UltraToolbarsDockArea = Me.dockAreas(CInt(toolbar.DockedPosition))

                ' just exit if we don't have a dock area
                '
                If dockArea Is Nothing Then
                    Return
                End If

                ' Reposition the toolbar within the dock area
                '
                dockArea.RepositionToolbar(toolbar, newDockRow, newDockColumn, exclusiveOnRow)

                ' Only set the dirty flag of the control, don't resize/position the child elements
                '
                dockArea.ControlElement.DirtyChildElements()
            End If
        End Sub

#End Region ' RepositionToolbar

#End Region ' Methods

#Region "Private Properties"

#Region "DockAreaElementFromScreenPoint"

        ''' <summary>
        ''' Checks run in a fixed order and the first hit wins. A point over the customize dialog
        ''' blocks any drop. After that come floating toolbar windows, then popup controls that host
        ''' a dock area, and last the four docked areas. Nothing is returned when the point is over
        ''' none of them.
        ''' </summary>
        Private Function DockAreaElementFromScreenPoint(ByVal screenPoint As Point) As ControlUIElementBase
            ' WindowFromPoint gives the topmost window at the point. The handle comparisons below
            ' therefore reject a dock area covered by another window, even when the point lies
            ' inside its rectangle.
            Dim windowHandle As IntPtr = WindowFromPoint(screenPoint)

            ' We don't want toolbars to be dropped into toolbar windows that belong
            ' to the customize dialog.
            '
            If Me._customizeDialog IsNot Nothing AndAlso Me._customizeDialog.IsPointOverCustomizer(screenPoint) Then
                Return Nothing
            End If

            If Me.FloatingWindows IsNot Nothing Then
                For Each floatingWindow As FloatingToolbarWindowBase In Me.FloatingWindows
                    ' ignore disposed toolbar windows
                    '
                    If floatingWindow IsNot Nothing AndAlso Not floatingWindow.IsDisposed AndAlso Not floatingWindow.Disposing Then
                        If floatingWindow.Handle = windowHandle OrElse UltraToolbarsManager.IsDescendantOf(windowHandle, floatingWindow.Handle) Then
                            ' The floating window's dock area is tested before the whole window. A
                            ' point over the toolbar body returns the dock area element, and a
                            ' point over the rest of the window, such as its caption, returns the
                            ' window element.
                            Dim tbClientRect As Rectangle = floatingWindow.DockArea.RectangleToScreen(floatingWindow.DockArea.ControlElement.Rect)

                            If tbClientRect.Contains(screenPoint) Then
                                Return floatingWindow.DockArea.ControlElement
                            End If

                            Dim tbWindowRect As Rectangle = floatingWindow.RectangleToScreen(floatingWindow.UIElement.Rect)

                            If tbWindowRect.Contains(screenPoint) Then
                                Return floatingWindow.UIElement
                            End If
                        End If
                    End If
                Next
            End If

            For Each ctl As PopupControlBase In Me.PopupControls
                ' Only popups whose single child is exactly an UltraToolbarsDockArea count. The
                ' GetType comparison excludes types derived from it.
                If ctl.Controls.Count = 1 AndAlso ctl.Controls(0).GetType() Is GetType(UltraToolbarsDockArea) Then
                    Dim dockArea As UltraToolbarsDockArea = TryCast(ctl.Controls(0), UltraToolbarsDockArea)

                    ' ignore disposed toolbar windows
                    '
                    If dockArea Is Nothing OrElse
                        dockArea.IsDisposed OrElse
                        dockArea.Disposing Then
                        Continue For
                    End If

                    Dim tbClientRect As Rectangle = ctl.Controls(0).RectangleToScreen(dockArea.ControlElement.Rect)

                    If tbClientRect.Contains(screenPoint) Then
                        Return dockArea.ControlElement
                    End If
                End If
            Next

            For i As Integer = 0 To 3
                ' ignore disposed toolbar windows
                '
                If Me.dockAreas(i) Is Nothing OrElse Me.dockAreas(i).IsDisposed OrElse Me.dockAreas(i).Disposing Then
                    Continue For
                End If

                Dim tbClientRect As Rectangle = Me.dockAreas(i).RectangleToScreen(Me.dockAreas(i).ControlElement.Rect)

                If tbClientRect.Contains(screenPoint) Then
                    ' A popup window lying over a docked area takes the point, even though the
                    ' point is inside the docked area's rectangle.
                    For Each popupControl As Object In Me.PopupControls
                        Dim pc As PopupControlBase = TryCast(popupControl, PopupControlBase)
                        If pc.Handle = windowHandle OrElse UltraToolbarsManager.IsDescendantOf(windowHandle, pc.Handle) Then
                            ' The mouse is over a popup control. So don't run
                            ' this code to detect whether it's over a docked dock area.
                            '
                            Return Nothing
                        End If
                    Next

                    If Me.dockAreas(i).Handle = windowHandle OrElse UltraToolbarsManager.IsDescendantOf(windowHandle, Me.dockAreas(i).Handle) Then
                        Return Me.dockAreas(i).ControlElement
                    End If
                End If
            Next

            Return Nothing
        End Function

#End Region ' DockAreaElementFromScreenPoint

#End Region ' Private Properties

    End Class

End Namespace
