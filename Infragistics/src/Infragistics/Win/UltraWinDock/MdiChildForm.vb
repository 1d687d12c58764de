' Hosts a DockableControlPane as a Windows Forms MDI child and keeps the form in step with the
' pane and its UltraDockManager. The constructor copies the pane's resolved close, maximize and
' minimize settings, its text and its icon onto the form. After that, two event handlers refresh
' those values whenever the pane or the manager reports a property change. Closing the form does
' not close the pane at once: the pane's container is moved back to the pane's parent, and the
' pane is marked Closed later through a posted call. The ICustomMdiTab members feed an MDI tab
' strip from the pane's settings and add dock, hide and float items to the tab's context menu.
' MdiChildForm adds code that shows the form's context menu in response to a window message.
Imports System
Imports System.Data
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

Imports Infragistics.Win
Imports Infragistics.Win.Serialization

Namespace Infragistics.Win.UltraWinDock

    Public Class MdiChildFormBase
        Implements Infragistics.Win.UltraWinTabs.ICustomMdiTab

        Private _pane As DockableControlPane
        Private _manager As UltraDockManager
        Private _dockableMenuItem As MenuItem
        Private _hideMenuItem As MenuItem
        Private _floatingMenuItem As MenuItem
        ''' <summary>
        ''' Backing value for ICustomMdiTab.IsMdiTab; it is stored for the tab strip and not read
        ''' anywhere else in this class.
        ''' </summary>
        Private isMdiTab As Boolean
        ''' <summary>
        ''' Subscribes to the pane and manager events before copying any state, so changes made
        ''' later reach the two handlers that keep the form up to date.
        ''' </summary>
        Friend Sub New(ByVal pane As DockableControlPane, ByVal manager As UltraDockManager)
            MyBase.New()

            Me._pane = pane
            Me._manager = manager

            AddHandler Me._pane.SubObjectPropChanged, AddressOf Me.OnSubObjectPropChanged
            AddHandler Me._manager.PropertyChanged, AddressOf Me.OnDockManagerPropertyChanged

            ' Each caption button is shown only when the resolved setting is exactly True; both
            ' Default and False hide it.
            Me.ControlBox = Me.Pane.SettingsResolved.AllowClose = DefaultableBoolean.True
            Me.MaximizeBox = Me.Pane.SettingsResolved.AllowMaximize = DefaultableBoolean.True
            Me.MinimizeBox = Me.Pane.SettingsResolved.AllowMinimize = DefaultableBoolean.True
            Dim txt As String = Me.Pane.Text
            ' Null or empty pane text becomes a single space. OnSubObjectPropChanged applies the
            ' same rule, so the form's caption is never set to empty text.
            If (txt Is Nothing OrElse txt.Length = 0) Then
                txt = " "
            End If
            Me.Text = txt
            Me.Icon = Me.Pane.MdiChildIcon
        End Sub

        Public ReadOnly Property Pane() As DockableControlPane
            Get
                Return Me._pane
            End Get
        End Property

        Protected Overridable ReadOnly Property IsFullTrust() As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property Manager() As UltraDockManager
            Get
                Return Me._manager
            End Get
        End Property

        ''' <summary>
        ''' Created once and reused. The text is reloaded from resources on every read, so each menu
        ''' build gets the current string.
        ''' </summary>
        Private ReadOnly Property DockableMenuItem() As MenuItem
            Get
                If (Me._dockableMenuItem Is Nothing) Then
                    Me._dockableMenuItem = New Infragistics.Win.IGControls.IGMenuItem(String.Empty, New EventHandler(AddressOf Me.OnMenuItemDockableClicked))
                End If
                Me._dockableMenuItem.Text = SR.GetString("ContextMenuDockable")
                Return Me._dockableMenuItem
            End Get
        End Property

        Private ReadOnly Property HideMenuItem() As MenuItem
            Get
                If (Me._hideMenuItem Is Nothing) Then
                    Me._hideMenuItem = New Infragistics.Win.IGControls.IGMenuItem(String.Empty, New EventHandler(AddressOf Me.OnMenuItemHideClicked))
                End If
                Me._hideMenuItem.Text = SR.GetString("ContextMenuHide")
                ' Rechecked on every read, so the item matches whether the pane's close button is
                ' enabled at the moment the tab menu is built.
                Me._hideMenuItem.Enabled = Me.Pane.IsButtonEnabled(PaneButton.Close)
                Return Me._hideMenuItem
            End Get
        End Property

        Private ReadOnly Property FloatingMenuItem() As MenuItem
            Get
                If (Me._floatingMenuItem Is Nothing) Then
                    Me._floatingMenuItem = New Infragistics.Win.IGControls.IGMenuItem(String.Empty, New EventHandler(AddressOf Me.OnMenuItemFloatingClicked))
                End If
                Me._floatingMenuItem.Text = SR.GetString("ContextMenuFloating")
                ' Enabled only when floating resolves to True, and rechecked each time the tab
                ' menu is initialized.
                Me._floatingMenuItem.Enabled = Me.Pane.SettingsResolved.AllowFloating = DefaultableBoolean.True
                Return Me._floatingMenuItem
            End Get
        End Property

        Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
            MyBase.OnParentChanged(e)
        End Sub

        ''' <summary>
        ''' The base raises Closing first so that a handler can cancel. Only an uncanceled close of
        ''' a pane that is still an MDI child, outside manager disposal, is turned into a pane
        ''' close.
        ''' </summary>
        Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
            MyBase.OnClosing(e)
            If Not e.Cancel AndAlso Me.Pane.IsMdiChild AndAlso Not Me._manager.IsDisposing Then
                ' While the manager is loading a layout from a stream, the pane is marked closed
                ' immediately. Otherwise DelayedFormClose is posted to the host control's message
                ' queue, so Closed is set only after this close has finished processing.
                If (Me._manager.IsLoadingFromStream) Then
                    Me.Pane.Closed = True
                Else
                    Me._manager.HostControl.BeginInvoke(New DelayedPaneClose(AddressOf Me.DelayedFormClose), _
                        New Object() {Me.Pane})
                End If
                ' The pane's container is hidden and moved into the pane's parent containing
                ' control. This takes it out of this form before the form is disposed along with
                ' its child controls.
                Me.Pane.Container.Visible = False
                Me._manager.ReparentControl(Me.Pane.Container, Me.Pane.Parent.ContainingControl)
            End If
        End Sub

        ''' <summary>
        ''' Tooltips are reset once a window handle exists for this form.
        ''' </summary>
        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            If (Not Me.Manager Is Nothing) Then
                Me.Manager.ResetTreeToolTips(Me)
            End If

        End Sub

        ''' <summary>
        ''' Changes triggered by this pane are skipped here, because OnSubObjectPropChanged already
        ''' handles them.
        ''' </summary>
        Private Sub OnDockManagerPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
            Dim change As Infragistics.Shared.PropChangeInfo = e.ChangeInfo.FindTrigger(Me.Pane)
            If Not change Is Nothing Then
                Exit Sub
            End If
            ' For other manager changes the root trigger is used. Visibility and enabled state are
            ' refreshed on every such change, before the specific property is examined.
            change = e.ChangeInfo.FindTrigger(Nothing)
            Me.Visible = Me._manager.IsMdiChildVisible(Me)
            Me.Enabled = Me.Manager.Enabled
            If TypeOf change.PropId Is PropertyIds Then
                Select Case DirectCast(change.PropId, PropertyIds)
                    Case PropertyIds.Closed
                        Me.Visible = Me._manager.IsMdiChildVisible(Me)
                    Case PropertyIds.AllowClose
                        Me.ControlBox = Me.Pane.SettingsResolved.AllowClose = DefaultableBoolean.True
                    Case PropertyIds.AllowMaximize
                        Me.MaximizeBox = Me.Pane.SettingsResolved.AllowMaximize = DefaultableBoolean.True
                    Case PropertyIds.AllowMinimize
                        Me.MinimizeBox = Me.Pane.SettingsResolved.AllowMinimize = DefaultableBoolean.True
                    Case PropertyIds.AllowFloating

                End Select
            End If
        End Sub

        ''' <summary>
        ''' Raised by the pane for changes to itself or its sub-objects; the outermost trigger
        ''' decides which form property is refreshed.
        ''' </summary>
        Private Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            ' Changes that arrive after the form is disposed are ignored.
            If Me.IsDisposed Then
                Exit Sub
            End If

            Dim propChange2 As Infragistics.Shared.PropChangeInfo = propChange.FindTrigger(Nothing)
            If TypeOf propChange2.PropId Is PropertyIds Then
                Dim txt As String
                Select Case DirectCast(propChange2.PropId, PropertyIds)
                    ' Visibility is recomputed both when the pane closes or reopens and when it
                    ' moves into or out of MDI-child mode.
                    Case PropertyIds.Closed, PropertyIds.IsMdiChild
                        Me.Visible = Me._manager.IsMdiChildVisible(Me)

                    Case PropertyIds.AllowClose
                        Me.ControlBox = Me.Pane.SettingsResolved.AllowClose = DefaultableBoolean.True

                    Case PropertyIds.AllowMaximize
                        Me.MaximizeBox = Me.Pane.SettingsResolved.AllowMaximize = DefaultableBoolean.True

                    Case PropertyIds.AllowMinimize
                        Me.MinimizeBox = Me.Pane.SettingsResolved.AllowMinimize = DefaultableBoolean.True

                    Case PropertyIds.Text, PropertyIds.TextTab
                        ' The text is reassigned only when it differs from the pane's. Empty pane
                        ' text never equals the form's single space, so the space is reapplied on
                        ' each such change.
                        If (Not String.Equals(Me.Text, Me.Pane.Text)) Then
                            txt = Me.Pane.Text
                            If (txt Is Nothing OrElse txt.Length = 0) Then
                                txt = " "
                            End If
                            Me.Text = txt
                        End If

                    Case PropertyIds.MdiChildIcon
                        Me.Icon = Me.Pane.MdiChildIcon
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Flips IsMdiChild on the pane and leaves the rest of the transition to the pane.
        ''' </summary>
        Private Sub OnMenuItemDockableClicked(ByVal sender As Object, ByVal e As EventArgs)
            Me.Pane.IsMdiChild = Not Me.Pane.IsMdiChild
        End Sub

        ''' <summary>
        ''' Goes through the pane's close-button handling rather than setting Closed directly, so
        ''' hiding behaves like clicking the pane's close button.
        ''' </summary>
        Private Sub OnMenuItemHideClicked(ByVal sender As Object, ByVal e As EventArgs)
            Me.Pane.ProcessButtonClick(PaneButton.Close, Nothing)
        End Sub

        Private Sub OnMenuItemFloatingClicked(ByVal sender As Object, ByVal e As EventArgs)
            Me.Pane.Float()
        End Sub

        ''' <summary>
        ''' Signature used with BeginInvoke in OnClosing; the pane travels as its single argument.
        ''' </summary>
        Private Delegate Sub DelayedPaneClose(ByVal pane As DockableControlPane)

        ''' <summary>
        ''' Runs once the posted call is dequeued. A pane that is no longer attached to a manager is
        ''' left untouched.
        ''' </summary>
        Private Sub DelayedFormClose(ByVal pane As DockableControlPane)
            If (pane.Manager Is Nothing) Then
                Exit Sub
            End If

            ' Ignore close when in the process of disposing
            ' from inside an MDI child form
            Dim form As System.Windows.Forms.Form = TryCast(pane.Manager.HostControl, System.Windows.Forms.Form)
            If Not (form Is Nothing) AndAlso form.IsMdiContainer Then
                If form.Disposing OrElse form.IsDisposed Then
                    Exit Sub
                End If
            End If

            pane.Closed = True
        End Sub

#Region "ICustomMdiTab Members"

        ''' <summary>
        ''' Inserts the dockable, hide and floating items plus a separator at positions 0 to 3,
        ''' ahead of any items the menu already has. The three items are reused, while the separator
        ''' is created new on each call.
        ''' </summary>
        Private Sub Infragistics_Win_UltraWinTabs_ICustomMdiTab_InitializeMenu(ByVal menu As System.Windows.Forms.ContextMenu) Implements Infragistics.Win.UltraWinTabs.ICustomMdiTab.InitializeMenu
            menu.MenuItems.Add(0, Me.DockableMenuItem)
            menu.MenuItems.Add(1, Me.HideMenuItem)
            menu.MenuItems.Add(2, Me.FloatingMenuItem)
            menu.MenuItems.Add(3, New Infragistics.Win.IGControls.IGMenuItem("-"))
        End Sub

        ''' <summary>
        ''' Turns tab state flags into the active, hot and selected booleans the pane's settings
        ''' expect; for example, Active Or Hot gives True, True, False. The last argument is always
        ''' False here.
        ''' </summary>
        Private Sub Infragistics_Win_UltraWinTabs_ICustomMdiTab_ResolveAppearance(ByVal tabState As Infragistics.Win.UltraWinTabs.TabState, ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags) Implements Infragistics.Win.UltraWinTabs.ICustomMdiTab.ResolveAppearance
            Me.Pane.SettingsResolved.ResolveTabAppearance(appearance, requestedProps, _
                 (tabState And Infragistics.Win.UltraWinTabs.TabState.Active) <> 0, (tabState And Infragistics.Win.UltraWinTabs.TabState.Hot) <> 0, _
                 (tabState And Infragistics.Win.UltraWinTabs.TabState.Selected) <> 0, False)
        End Sub

        ''' <summary>
        ''' Matches the ControlBox rule: closing is allowed only when the resolved setting is True.
        ''' </summary>
        Private ReadOnly Property Infragistics_Win_UltraWinTabs_ICustomMdiTab_AllowClose() As Boolean Implements Infragistics.Win.UltraWinTabs.ICustomMdiTab.AllowClose
            Get
                Return Me.Pane.SettingsResolved.AllowClose = DefaultableBoolean.True
            End Get
        End Property

        Private Property Infragistics_Win_UltraWinTabs_ICustomMdiTab_IsMdiTab() As Boolean Implements Infragistics.Win.UltraWinTabs.ICustomMdiTab.IsMdiTab
            Get
                Return Me.isMdiTab
            End Get
            Set(ByVal Value As Boolean)
                Me.isMdiTab = Value
            End Set
        End Property

        Private Sub Infragistics_Win_UltraWinTabs_ICustomMdiTab_Close() Implements Infragistics.Win.UltraWinTabs.ICustomMdiTab.Close
            Me.Close()
        End Sub

        Private ReadOnly Property Infragistics_Win_UltraWinTabs_ICustomMdiTab_TabWidth() As Integer Implements Infragistics.Win.UltraWinTabs.ICustomMdiTab.TabWidth
            Get
                Return Me.Pane.SettingsResolved.TabWidth
            End Get
        End Property

        ''' <summary>
        ''' The pane's internal id, not the form, is what identifies this tab.
        ''' </summary>
        Private ReadOnly Property Infragistics_Win_UltraWinTabs_ICustomMdiTab_UniqueId() As Object Implements Infragistics.Win.UltraWinTabs.ICustomMdiTab.UniqueId
            Get
                Return Me.Pane.InternalId
            End Get
        End Property

        Private ReadOnly Property Infragistics_Win_UltraWinTabs_ICustomMdiTab_HotTrack() As Infragistics.Win.DefaultableBoolean Implements Infragistics.Win.UltraWinTabs.ICustomMdiTab.HotTrack
            Get
                Return DefaultableBoolean.Default
            End Get
        End Property

        ''' <summary>
        ''' Uses the pane's resolved tab text, which can differ from the form caption taken from
        ''' Pane.Text.
        ''' </summary>
        Private ReadOnly Property Infragistics_Win_UltraWinTabs_ICustomMdiTab_Text() As String Implements Infragistics.Win.UltraWinTabs.ICustomMdiTab.Text
            Get
                Return Me.Pane.TextTabResolved
            End Get
        End Property

        Private ReadOnly Property Infragistics_Win_UltraWinTabs_ICustomMdiTab_ToolTip() As String Implements Infragistics.Win.UltraWinTabs.ICustomMdiTab.ToolTip
            Get
                Return Me.Pane.ToolTipTab
            End Get
        End Property

        Private ReadOnly Property Infragistics_Win_UltraWinTabs_ICustomMdiTab_HasTabImage() As Boolean Implements Infragistics.Win.UltraWinTabs.ICustomMdiTab.HasTabImage
            Get
                Return Me.Pane.SettingsResolved.HasTabImage
            End Get
        End Property

        Private ReadOnly Property Infragistics_Win_UltraWinTabs_ICustomMdiTab_ImageList() As System.Windows.Forms.ImageList Implements Infragistics.Win.UltraWinTabs.ICustomMdiTab.ImageList
            Get
                Return Me.Manager.ImageList
            End Get
        End Property

        Private ReadOnly Property Infragistics_Win_UltraWinTabs_ICustomMdiTab_ImageTransparentColor() As System.Drawing.Color Implements Infragistics.Win.UltraWinTabs.ICustomMdiTab.ImageTransparentColor
            Get
                Return Me.Manager.ImageTransparentColor
            End Get
        End Property
        'END ICustomMdiTab Members

#End Region

    End Class

    ''' <summary>
    ''' Adds handling for one window message, which shows the form's ContextMenu at the point
    ''' carried in that message.
    ''' </summary>
    Public Class MdiChildForm
        Inherits MdiChildFormBase

        Friend Sub New(ByVal pane As DockableControlPane, ByVal manager As UltraDockManager)
            MyBase.New(pane, manager)
        End Sub

        ''' <summary>
        ''' Reports full trust, whereas MdiChildFormBase returns False.
        ''' </summary>
        Protected Overrides ReadOnly Property IsFullTrust() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Sub WndProc(ByRef message As System.Windows.Forms.Message)
            ' The base handler runs first. The menu is then shown only if one is assigned and the
            ' form is not being disposed.
            If message.Msg = &HA5 Then
                MyBase.WndProc(message)

                If Me.ContextMenu Is Nothing OrElse Me.Disposing OrElse Me.IsDisposed Then
                    Exit Sub
                End If

                ' Keeps the low 32 bits of LParam as a signed value, which works the same in
                ' 32-bit and 64-bit processes.
                Dim dword As Integer = CInt((message.LParam.ToInt64() << 32) >> 32)

                ' The low word is sign-extended for x, and the high word is taken by arithmetic
                ' shift for y, so negative coordinates survive. For example, dword &H0064FFF6
                ' gives low -10 and high 100.
                Dim low As Integer = (dword << 16) >> 16
                Dim high As Integer = dword >> 16

                ' Converted from screen coordinates to client coordinates, because
                ' ContextMenu.Show takes a point relative to the control passed in.
                Dim clientPoint As Point = Me.PointToClient(New Point(low, high))

                Me.ContextMenu.Show(Me, clientPoint)
            Else
                MyBase.WndProc(message)
            End If

        End Sub 'WndProc
    End Class 'MdiChildForm

End Namespace
