' Implements the auto-hide flyout that slides out of an unpinned tab area to show one
' DockableControlPane at a time. ShowFlyoutPane hides any current pane, records the tab area, dock
' side and pane, and sizes the control from the pane's flyout size plus one splitter width. It
' then either snaps the control open or starts an animation timer that grows the bounds step by
' step. A second timer polls at the manager's auto-hide delay and moves the FlyoutState according
' to mouse position, pane activation and drags, finally calling HideFlyoutPane.
' HideFlyoutImmediately is the shared teardown for both timers, the event subscriptions and the
' AfterHideFlyout event.
#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.ComponentModel.Design
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinTabs
Imports System.Drawing
Imports System.Security
Imports System.Security.Permissions
Imports Infragistics.Win.UltraWinDock.Design
Imports System.Runtime.InteropServices
Imports System.Drawing.Design


#End Region ' Imports

Namespace Infragistics.Win.UltraWinDock

#Region "AutoHideControl Class"
    <Designer(GetType(Infragistics.Win.UltraWinDock.Design.AutoHideContainerDesigner), GetType(IDesigner))>
    <ToolboxItem(False)>
    Partial Public Class AutoHideControl
        Inherits DockControlBase
        Implements IDockingArea, ILayoutItem

#Region "Member Variables"

        ''' <summary>
        ''' Milliseconds between animation ticks; it is read only when the animation timer is
        ''' created, so a change takes effect on the next animation.
        ''' </summary>
        Private animationStepInterval As Integer


#End Region ' Member Variables

#Region "Infrastructure"

        ''' <summary>
        ''' Created on first access to ControlUIElement.
        ''' </summary>
        Private controlElement As AutoHideControlUIElement = Nothing

        ' Need to be able to access this from the ui element
        '
        Private currentFlyoutPane As DockableControlPane = Nothing

        ''' <summary>
        ''' Tab area the current flyout came from; Nothing while hidden.
        ''' </summary>
        Private _tabArea As UnpinnedTabArea = Nothing

        ''' <summary>
        ''' Taken from the tab area's Dock when a pane is shown; it drives IsVertical, the bounds
        ''' sync, DisplayRectangle and the animation's growth direction.
        ''' </summary>
        Private _dockLocation As DockStyle = DockStyle.None
        '

        Private hideTimer As System.Windows.Forms.Timer = Nothing
        ''' <summary>
        ''' Both timers are created on start and disposed on stop, so a Nothing field means that
        ''' timer is idle.
        ''' </summary>
        Private animationTimer As System.Windows.Forms.Timer = Nothing
        ''' <summary>
        ''' Current phase of the flyout; both the hide timer and the animation timer read and
        ''' advance it.
        ''' </summary>
        Private _state As FlyoutState = FlyoutState.Hidden
        ''' <summary>
        ''' Handler delegates are created once and cached, so every AddHandler is matched by a
        ''' RemoveHandler with the same instance.
        ''' </summary>
        Private _tabAreaResizeHandler As EventHandler = Nothing
        Private _animationTimerTickHandler As EventHandler = Nothing
        Private _hideTimerTickHandler As EventHandler = Nothing

        ''' <summary>
        ''' Pane whose tab the mouse last entered; IsMouseOverTab consults it only when no manager
        ''' exists.
        ''' </summary>
        Private hotTrackTabPane As DockableControlPane = Nothing
        ''' <summary>
        ''' Moment the mouse was seen leaving a displayed flyout; the auto-hide delay is measured
        ''' from it.
        ''' </summary>
        Private mouseLeaveTime As DateTime = DateTime.MaxValue
        ''' <summary>
        ''' Growth added to the bounds on each animation tick; it is negated while closing.
        ''' </summary>
        Private stepOffsetSize As Size = Size.Empty
        ''' <summary>
        ''' Opening counts up from firstStep and closing counts down from lastStep.
        ''' </summary>
        Private currentAnimationStep As Integer = 0
        Private ReadOnly firstStep As Integer = 1
        Private lastStep As Integer = 10
        ''' <summary>
        ''' Full control size including one splitter width, applied when the flyout snaps open.
        ''' </summary>
        Private flyoutSize As Size = Size.Empty

        ' for activation tracking
        Private checkActiveState As Boolean = True
        ''' <summary>
        ''' While checkActiveState is False, the hide timer ignores pane activation until the form's
        ''' active control differs from this remembered one. Focusing something else therefore turns
        ''' the activation check back on.
        ''' </summary>
        Private previousActiveControl As Control = Nothing


        ''' <summary>
        ''' Set when the hide timer starts, so the first tick does not turn the activation check
        ''' back on.
        ''' </summary>
        Private isFirstHideTick As Boolean = False


#End Region ' Infrastructure

#Region "Constructors"

        Public Sub New()
            MyBase.New()
            ' Clearing Selectable keeps the flyout control itself from taking focus.
            Me.SetStyle(ControlStyles.Selectable, False)
        End Sub

#End Region ' Constructors

#Region "Overrides"

        ' Created our own UI element.
        '
        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                ' The element is created lazily and only for an UltraDockManager owner; otherwise
                ' Nothing is returned.
                If Me.controlElement Is Nothing AndAlso TypeOf Me.Owner Is UltraDockManager Then
                    Me.controlElement = New AutoHideControlUIElement(Me, CType(Me.Owner, UltraDockManager))
                End If

                Return Me.controlElement
            End Get
        End Property

#End Region ' Overrides

#Region "Properties"

        Private ReadOnly Property TabAreaResizeHandler() As EventHandler
            Get
                If _tabAreaResizeHandler Is Nothing Then
                    _tabAreaResizeHandler = AddressOf Me.OnTabAreaResize
                End If
                Return _tabAreaResizeHandler
            End Get
        End Property
        Private ReadOnly Property HideTimerTickHandler() As EventHandler
            Get
                If _hideTimerTickHandler Is Nothing Then
                    _hideTimerTickHandler = AddressOf Me.OnHideTimerTick
                End If
                Return _hideTimerTickHandler
            End Get
        End Property
        Private ReadOnly Property AnimationTimerTickHandler() As EventHandler
            Get
                If _animationTimerTickHandler Is Nothing Then
                    _animationTimerTickHandler = AddressOf Me.OnAnimationTimerTick
                End If
                Return _animationTimerTickHandler
            End Get
        End Property

        Friend ReadOnly Property DockLocation() As DockStyle
            Get
                Return Me._dockLocation
            End Get
        End Property

        Private ReadOnly Property Manager() As UltraDockManager
            Get
                Return TryCast(Me.Owner, UltraDockManager)
            End Get
        End Property

        ''' <summary>
        ''' Left and right flyouts grow horizontally and count as vertical; every other dock side
        ''' counts as horizontal.
        ''' </summary>
        Friend ReadOnly Property IsVertical() As Boolean
            Get
                Select Case Me.DockLocation
                    Case DockStyle.Left, DockStyle.Right
                        Return True
                    Case Else 'DockStyle.Top, DockStyle.Bottom, DockStyle.Fill, DockStyle.None
                        Return False
                End Select
            End Get
        End Property

        Friend ReadOnly Property FlyoutPane() As DockableControlPane
            Get
                Return Me.currentFlyoutPane
            End Get
        End Property
        Friend ReadOnly Property TabArea() As UnpinnedTabArea
            Get
                Return Me._tabArea
            End Get
        End Property
        Friend ReadOnly Property State() As FlyoutState
            Get
                Return Me._state
            End Get
        End Property
        ''' <summary>
        ''' Uses the base display rectangle, so the splitter strip counts as part of the control.
        ''' </summary>
        Private ReadOnly Property IsMouseOverControl() As Boolean
            Get
                If Not Me.Visible Then
                    Return False
                End If

                If Me.IsDisposed OrElse Me.Disposing Then
                    Return False
                End If

                Dim p As Point = Control.MousePosition
                p = Me.PointToClient(p)

                Return MyBase.DisplayRectangle.Contains(p)
            End Get
        End Property
        ''' <summary>
        ''' Removes the splitter strip from the side facing away from the tab area. For example,
        ''' docked Left with a base rectangle of (0, 0, 200, 400) and a splitter width of 4, the
        ''' result is (0, 0, 196, 400); docked Right it becomes (4, 0, 196, 400).
        ''' </summary>
        Public Overrides ReadOnly Property DisplayRectangle() As Rectangle
            Get
                Dim rect As Rectangle
                Dim tabArea As UnpinnedTabArea

                rect = MyBase.DisplayRectangle

                tabArea = Me.TabArea
                If tabArea Is Nothing OrElse Me.Manager Is Nothing Then
                    Return rect
                End If

                Dim splitterWidth As Integer = Me.Manager.SplitterBarWidth

                Select Case Me.DockLocation
                    Case DockStyle.Left
                        rect.Width -= splitterWidth
                    Case DockStyle.Right
                        rect.X += splitterWidth
                        rect.Width -= splitterWidth
                    Case DockStyle.Top
                        rect.Height -= splitterWidth

                    Case DockStyle.Bottom
                        rect.Height -= splitterWidth
                        rect.Y += splitterWidth
                End Select


                Return rect
            End Get
        End Property

        ''' <summary>
        ''' With a manager, this hit-tests the screen mouse position and returns True only when the
        ''' element under it lies inside a tab item whose pane is the current flyout pane. Without a
        ''' manager it compares against the tab last entered, which is also True when both are
        ''' Nothing.
        ''' </summary>
        Private ReadOnly Property IsMouseOverTab() As Boolean
            Get
                ' If we are in a designer session we can't use the ManagerUI.HotTrackTab and
                ' onmouseenter and leave isnt working as before so we try something more complicated
                ' like or equal to the hot track tab.
                If Me.Manager IsNot Nothing Then
                    Dim elementFromPoint As UIElement = Me.Manager.ElementFromPoint(MousePosition)
                    If elementFromPoint IsNot Nothing AndAlso elementFromPoint.GetAncestor(GetType(Infragistics.Win.UltraWinTabs.TabItemUIElement)) IsNot Nothing Then
                        Dim dcp As Object = elementFromPoint.GetContext(GetType(DockablePaneBase))
                        Return dcp Is Me.currentFlyoutPane
                    Else
                        Return False
                    End If
                End If
                Return Me.currentFlyoutPane Is Me.hotTrackTabPane
            End Get
        End Property
        Private ReadOnly Property IsFlyoutPaneActive() As Boolean
            Get
                Return Me.currentFlyoutPane IsNot Nothing AndAlso Me.currentFlyoutPane.IsActive
            End Get
        End Property
        ''' <summary>
        ''' Returns the active form's active control, or Nothing when no form is active or the
        ''' permission assert raises a SecurityException.
        ''' </summary>
        Private ReadOnly Property CurrentActiveControl() As Control
            Get
                Try
                    Dim uiPermission As UIPermission = New UIPermission(UIPermissionWindow.AllWindows)
                    uiPermission.Assert()

                    Dim currentForm As Form = Form.ActiveForm
                    If currentForm IsNot Nothing Then
                        Return currentForm.ActiveControl
                    End If
                Catch ex As SecurityException
                End Try
                Return Nothing

            End Get
        End Property

#End Region ' Properties

#Region "Methods"

#Region "Overrides"

        ''' <summary>
        ''' Both timers hold tick handlers bound to this control, so they are stopped and disposed
        ''' before the base disposal.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' There are resources external to the control
            ' that need to be cleaned up.
            '
            Me.StopHideTimer()
            Me.StopAnimationTimer()

            MyBase.Dispose(disposing)
        End Sub

#End Region ' Overrides

#Region "Private"

        Private Sub OnTabAreaResize(ByVal sender As Object, ByVal e As EventArgs)
            Me.SyncControlBounds()
        End Sub
        ''' <summary>
        ''' Keeps the flyout attached to the inner unpinned tab area: it keeps its own thickness
        ''' along the dock axis and spans the whole length of the other axis. For example, docked
        ''' Right with an area of (10, 20, 300, 400) and a width of 150, the bounds become (160, 20,
        ''' 150, 400). Fill and None leave the bounds unchanged. A manager is required.
        ''' </summary>
        Friend Sub SyncControlBounds()
            Dim r As Rectangle = Me.Manager.InnerUnpinnedTabAreaBounds

            Select Case Me.DockLocation
                Case DockStyle.Left
                    Me.Bounds = New Rectangle(r.X, r.Y, Me.Size.Width, r.Height)
                Case DockStyle.Right
                    Me.Bounds = New Rectangle(r.Right - Me.Size.Width, r.Y, Me.Size.Width, r.Height)
                Case DockStyle.Top
                    Me.Bounds = New Rectangle(r.X, r.Y, r.Width, Me.Size.Height)
                Case DockStyle.Bottom
                    Me.Bounds = New Rectangle(r.X, r.Bottom - Me.Size.Height, r.Width, Me.Size.Height)
            End Select
        End Sub
        ''' <summary>
        ''' Polls at the auto-hide delay interval. Activation counts only while checkActiveState is
        ''' set, and the check is turned back on once the active control changes, except on the
        ''' first tick after the timer starts.
        ''' </summary>
        Private Sub OnHideTimerTick(ByVal sender As Object, ByVal e As EventArgs)
            Dim isActive As Boolean = If(Me.checkActiveState, Me.IsFlyoutPaneActive, False)

            ' Setting the activestate back to true if we deactivate the control and reactivate it on the
            ' same flyoutpane during the periode of time AutoHideDelay. But only setting this if not the 
            ' first HideTick which is after start timer.
            If (Not Me.isFirstHideTick AndAlso Not Me.checkActiveState) AndAlso Me.previousActiveControl IsNot Me.CurrentActiveControl Then
                Me.checkActiveState = True
                isActive = Me.IsFlyoutPaneActive
                Me.previousActiveControl = Me.CurrentActiveControl
            End If
            Me.isFirstHideTick = False


            ' Closing and OpeningMouseHover flip into each other while the slide animation runs,
            ' so moving the mouse back reverses a closing slide and leaving again reverses it
            ' back. Opening and ForceClosing are never switched here.
            Select Case Me.State
                Case FlyoutState.Hidden
                    Me.StopHideTimer()

                Case FlyoutState.Closing
                    If Me.IsMouseOverTab OrElse Me.IsMouseOverControl OrElse isActive Then
                        Me._state = FlyoutState.OpeningMouseHover
                    End If

                Case FlyoutState.OpeningMouseHover
                    If (Not Me.IsMouseOverTab AndAlso Not Me.IsMouseOverControl) AndAlso Not isActive Then
                        Me._state = FlyoutState.Closing
                    End If

                ' Leaving a displayed flyout only starts the countdown; hiding happens on a later
                ' tick in DisplayedPotentialHide.
                Case FlyoutState.Displayed

                    ' Check if the mouse is over the pane
                    If Not isActive AndAlso (Not Me.IsMouseOverTab AndAlso Not Me.IsMouseOverControl) Then
                        Me.mouseLeaveTime = DateTime.Now
                        Me._state = FlyoutState.DisplayedPotentialHide

                        ' Remember the active control to detect when we reactivate the flyoutpane within the
                        ' periode of autohidedelay
                        If Not Me.checkActiveState Then Me.previousActiveControl = Me.CurrentActiveControl

                    End If

                Case FlyoutState.DisplayedPotentialHide

                    ' Added check to update the isActive variable if the focus is changed on the control so 
                    ' the user dont have to move the mouse into the pane to allow focus to be set to any controls
                    ' in the flyoutPane.
                    If Not Me.checkActiveState AndAlso Me.previousActiveControl IsNot Me.CurrentActiveControl Then
                        Me.checkActiveState = True
                        isActive = Me.IsFlyoutPaneActive
                    End If

                    ' Check if the mouse has moved back over the tab
                    If Me.IsMouseOverTab OrElse Me.IsMouseOverControl OrElse isActive Then
                        Me._state = FlyoutState.Displayed
                    Else
                        ' Don't hide the flyout until the drag is concluded.
                        ' 
                        If (Me.Manager.DragManager.IsDragging) OrElse Me.Capture Then
                            Me._state = FlyoutState.Displayed
                            Return
                        End If

                        ' Example: with an AutoHideDelay of 800 ms and the mouse seen leaving at
                        ' time T, a tick at T plus 790 ms keeps waiting, while one at T plus 800
                        ' ms or later hides the flyout, sliding it if the manager has animation
                        ' enabled.
                        Dim timeSpan As TimeSpan = DateTime.Now.Subtract(Me.mouseLeaveTime)

                        If timeSpan.TotalMilliseconds >= Me.Manager.AutoHideDelay Then
                            Me.HideFlyoutPane(Me.Manager.AnimationEnabled)
                        End If
                    End If
            End Select
        End Sub
        ''' <summary>
        ''' Each tick grows or shrinks the bounds by stepOffsetSize. Right and Bottom flyouts also
        ''' move their X or Y, so the edge next to the tab area stays fixed. Ticks are skipped
        ''' during a pane drag, and the timer stops itself in any state other than opening or
        ''' closing.
        ''' </summary>
        Private Sub OnAnimationTimerTick(ByVal sender As Object, ByVal e As EventArgs)
            ' If we're dragging, don't do anything.
            If Me.Manager.DragManager.IsDragging Then
                Return
            End If

            Dim offsetSize As Size = Me.stepOffsetSize
            Dim stepDirection As Integer = 1
            Dim rect As Rectangle

            Select Case Me.State
                Case FlyoutState.Closing, FlyoutState.ForceClosing
                    ' Making the offsetSize equal to showing it but reversed.
                    '
                    offsetSize.Width *= -1
                    offsetSize.Height *= -1
                    stepDirection = -1
                Case FlyoutState.Opening, FlyoutState.OpeningMouseHover
                Case Else
                    Me.StopAnimationTimer()
                    Return
            End Select

            rect = Me.Bounds

            Select Case Me.DockLocation
                Case DockStyle.Left
                    rect.Width += offsetSize.Width
                Case DockStyle.Right
                    rect.Width += offsetSize.Width
                    rect.X -= offsetSize.Width
                Case DockStyle.Top
                    rect.Height += offsetSize.Height
                Case DockStyle.Bottom
                    rect.Height += offsetSize.Height
                    rect.Y -= offsetSize.Height
            End Select

            ' Opening starts at step 1 and lastStep is normally 10, so steps 2 to 9 apply
            ' intermediate bounds and reaching 10 snaps to full size. Closing runs the same range
            ' downward, and reaching step 1 hides the flyout, which also stops this timer.
            Me.currentAnimationStep += stepDirection

            If Me.currentAnimationStep <= Me.firstStep Then
                Me.HideFlyoutImmediately()
            ElseIf Me.currentAnimationStep >= Me.lastStep Then
                Me.ShowFlyoutImmediately()

                Me.StopAnimationTimer()
            Else
                Me.BringToFront()
                Me.Visible = True
                Me.Bounds = rect
            End If
        End Sub

        Private Sub StartHideTimer()
            ' The guard makes repeated starts do nothing, so a running timer keeps its original
            ' interval.
            If Me.hideTimer Is Nothing Then
                ' Setting this variable to check if we are at the first tick in the OnHideTimerTick Method.
                Me.isFirstHideTick = True

                Me.hideTimer = Utilities.CreateTimer()

                Dim delay As Integer = Me.Manager.AutoHideDelay
                ' Timer intervals must be positive, so a zero or negative delay becomes 1 ms.
                Me.hideTimer.Interval = If(delay <= 0, 1, delay)
                AddHandler Me.hideTimer.Tick, Me.HideTimerTickHandler
                Me.hideTimer.Start()
            End If
        End Sub

        Private Sub StopHideTimer()
            If Me.hideTimer IsNot Nothing Then
                Me.hideTimer.Stop()
                RemoveHandler Me.hideTimer.Tick, Me.HideTimerTickHandler
                Me.hideTimer.Dispose()
                Me.hideTimer = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Does nothing if an animation timer already exists, so a new show or hide reuses the
        ''' running timer and its interval.
        ''' </summary>
        Private Sub StartAnimationTimer()
            If Me.animationTimer Is Nothing Then
                Me.animationTimer = Utilities.CreateTimer()
                Me.animationTimer.Interval = Me.animationStepInterval
                AddHandler Me.animationTimer.Tick, Me.AnimationTimerTickHandler
                Me.animationTimer.Start()
            End If
        End Sub
        Private Sub StopAnimationTimer()
            If Me.animationTimer IsNot Nothing Then
                Me.animationTimer.Stop()
                RemoveHandler Me.animationTimer.Tick, Me.AnimationTimerTickHandler
                Me.animationTimer.Dispose()
                Me.animationTimer = Nothing
            End If
        End Sub

#End Region ' Private

#Region "Internal"

        ''' <summary>
        ''' Identity comparison; Nothing matches when no pane is displayed.
        ''' </summary>
        Friend Function IsPaneDisplayed(ByVal pane As DockableControlPane) As Boolean
            Return pane Is Me.currentFlyoutPane
        End Function

        ''' <summary>
        ''' These two only feed the fallback in IsMouseOverTab that is used when no manager exists.
        ''' </summary>
        Friend Sub MouseEnterAutoHideTab(ByVal pane As DockableControlPane)
            Me.hotTrackTabPane = pane
        End Sub


        Friend Sub MouseLeaveAutoHideTab(ByVal pane As DockableControlPane)
            Me.hotTrackTabPane = Nothing
        End Sub

#End Region ' Internal

#Region "Protected"

        ''' <summary>
        ''' Hides without animation as soon as the displayed pane reports itself closed; the handler
        ''' is attached only while a pane is shown.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            If Me.currentFlyoutPane.Closed Then
                Me.HideFlyoutPane(False)
            End If
        End Sub

#End Region ' Protected

#Region "Flyout Pane Methods"

        ''' <summary>
        ''' The same pane returns at once. Otherwise the current flyout is first hidden without
        ''' animation, so passing Nothing only hides. A BeforeShowFlyout handler can cancel, which
        ''' leaves the flyout hidden.
        ''' </summary>
        Friend Sub ShowFlyoutPane(ByVal pane As DockableControlPane, ByVal tabArea As UnpinnedTabArea, ByVal slide As Boolean, ByVal honorActiveState As DefaultableBoolean)
            ' Check the honor active state, if this parameter is not default, override the
            ' activeState depending on what the user specify, else check the activeState, you
            ' in other words most cases we dont want a auto hide control pane to steel the activestate
            ' from the ControlPane we activated on the form. If the docked controlPane is active and we
            ' moved the mouse to activate a autohide control and set focus on a editcontrol border problems
            ' occour in some cases.

            ' If the same flyoutPane is still active, return
            If Me.IsPaneDisplayed(pane) Then
                Return
            End If

            ' Hide the current flyout pane.
            Me.HideFlyoutPane(False)

            If pane Is Nothing Then
                Return
            End If

            Dim e As CancelableControlPaneEventArgs = Nothing

            If pane IsNot Nothing Then
                e = New CancelableControlPaneEventArgs(pane)
                Me.Manager.FireEvent(DockManagerEventIds.BeforeShowFlyout, e)
                If e.Cancel Then
                    Return
                End If
            End If

            ' By default, activation keeps the flyout open only if the pane is unpinned and not
            ' already active. honorActiveState True or False overrides that, and Default keeps it.
            Me.checkActiveState = pane.IsUnpinned AndAlso Not pane.IsActive
            Select Case honorActiveState
                Case DefaultableBoolean.False
                    Me.checkActiveState = False
                Case DefaultableBoolean.True
                    Me.checkActiveState = True
            End Select

            ' Reset the activecontrol to what its now since we will possibly get some messages that would
            ' screw it up once we are displayed.
            Me.previousActiveControl = Me.CurrentActiveControl

            ' Set the current tab and pane items
            Me._state = FlyoutState.Opening

            Me._tabArea = tabArea
            Me.currentFlyoutPane = pane


            ' The dock side must be set before IsVertical, SyncControlBounds and the size update
            ' run, since each of them reads it.
            Me._dockLocation = tabArea.Dock

            Dim objTabInfo As TabManagerBase = Me.Manager.GetOwningTabInfo(pane)
            ' Without owning tab info, the partly set state is torn down again.
            If objTabInfo Is Nothing Then
                Me.HideFlyoutImmediately()
                Return
            End If

            objTabInfo.SelectedTabItem = pane
            objTabInfo.Dirty(True, False, True)

            ' Setup
            AddHandler tabArea.Resize, Me.TabAreaResizeHandler
            AddHandler tabArea.LocationChanged, Me.TabAreaResizeHandler

            AddHandler pane.SubObjectPropChanged, Me.SubObjectPropChangeHandler

            ' Update the flyout size if necessary
            Me.UpdateFlyoutSizeFromPane()

            ' Calculations
            Dim isVertical As Boolean = Me.IsVertical
            Dim splitterWidth As Integer = Me.Manager.SplitterBarWidth

            ' Setting the size before location speed the flyout, if you have
            ' animation effect on load of the flyout control. This cause for faster animation meaning
            ' faster slide effect when showing a pane.
            ' Do the work.
            Me.Size = Size.Empty ' Reset our size so that the code below will ensure that we resize correctly
            ' Collapsing to an empty size and then syncing places the control at zero thickness on
            ' the tab area edge, which is where the slide starts.
            Me.SyncControlBounds()

            ' flyoutSize holds only the pane area, so one splitter width is added to get the
            ' control's full size; a vertical pane 200 wide with a 4 pixel splitter opens to 204.
            If isVertical Then
                Me.flyoutSize.Width += splitterWidth
            Else
                Me.flyoutSize.Height += splitterWidth
            End If

            Me.PrepareAnimationInfo()

            Me.currentAnimationStep = Me.firstStep

            ' Open it up.
            pane.Container.Visible = True

            ' Sliding shows the control at zero thickness and lets the animation timer grow it;
            ' otherwise it snaps to full size at once.
            If slide Then
                Me.Visible = True

                Me.StartAnimationTimer()
            Else
                Me.ShowFlyoutImmediately()
            End If

            ' The hide timer runs for every shown flyout, animated or not.
            Me.StartHideTimer()
        End Sub     ' ShowFlyoutPane

        ''' <summary>
        ''' The state becomes Displayed before the size changes, so OnSizeChanged writes the
        ''' resulting size back to the pane. The bounds are synced again afterwards, because the new
        ''' size alone would leave Right and Bottom flyouts off their anchor edge.
        ''' </summary>
        Private Sub ShowFlyoutImmediately()
            Me._state = FlyoutState.Displayed

            If Me.currentFlyoutPane IsNot Nothing Then
                Me.currentFlyoutPane.Container.Dock = DockStyle.Fill
            End If

            Me.Size = Me.flyoutSize

            Me.SyncControlBounds()

            Me.Visible = True

            Me.BringToFront()

        End Sub
        Friend Overloads Sub HideFlyoutPane(ByVal slide As Boolean)
            Me.HideFlyoutPane(slide, False)
        End Sub
        ''' <summary>
        ''' Without sliding, or with no pane shown, the flyout hides at once. Otherwise the
        ''' animation runs backward from lastStep. ForceClosing differs from Closing only in that
        ''' the hide timer will not reopen it when the mouse returns.
        ''' </summary>
        Friend Overloads Sub HideFlyoutPane(ByVal slide As Boolean, ByVal force As Boolean)
            If Not slide OrElse Me.currentFlyoutPane Is Nothing Then
                Me.HideFlyoutImmediately()
                Return
            End If

            Me.PrepareAnimationInfo()
            If force Then
                _state = FlyoutState.ForceClosing
            Else
                _state = FlyoutState.Closing
            End If
            Me.currentAnimationStep = Me.lastStep

            Me.StartAnimationTimer()
        End Sub
        ''' <summary>
        ''' Fields are copied to locals first because they are cleared before the cleanup that needs
        ''' them. With nothing shown, the call still stops both timers and hides the control, and
        ''' AfterHideFlyout fires only when a pane was displayed.
        ''' </summary>
        Friend Sub HideFlyoutImmediately()
            Dim currentFlyout As DockableControlPane = Me.currentFlyoutPane
            Dim tabArea As UnpinnedTabArea = Me.TabArea

            ' Don't wrap in If Me.IsOpen Then...
            ' as we need to kill the timer regardless

            ' Set private flags
            Me._state = FlyoutState.Hidden

            ' Stop any operations and make us invisible
            Me.StopAnimationTimer()
            Me.StopHideTimer()

            Me.Visible = False

            Me.currentFlyoutPane = Nothing

            ' Remove from the Controls collection and call out tabs.
            If currentFlyout IsNot Nothing Then
                RemoveHandler currentFlyout.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                ' The container is reset only if it is still a child of this control.
                If MyBase.Contains(currentFlyout.Container) Then
                    currentFlyout.Container.Dock = DockStyle.None
                    currentFlyout.Container.Visible = False

                    currentFlyout.HideControls()
                End If
            End If

            Me._tabArea = Nothing
            If tabArea IsNot Nothing Then
                RemoveHandler tabArea.Resize, Me.TabAreaResizeHandler
                RemoveHandler tabArea.LocationChanged, Me.TabAreaResizeHandler
            End If

            If currentFlyout IsNot Nothing Then
                Dim e As New ControlPaneEventArgs(currentFlyout)
                Me.Manager.FireEvent(DockManagerEventIds.AfterHideFlyout, e)
            End If
        End Sub

        ''' <summary>
        ''' A resize while displayed returns a potential hide to Displayed and stores the new pane
        ''' size. The dock-axis dimension comes from DisplayRectangle, so the splitter is excluded:
        ''' a vertical flyout resized to 254 with a 4 pixel splitter stores a width of 250, while
        ''' flyoutSize keeps the full 254.
        ''' </summary>
        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            If Me.State = FlyoutState.Displayed OrElse Me.State = FlyoutState.DisplayedPotentialHide Then
                Me._state = FlyoutState.Displayed

                If Me.currentFlyoutPane IsNot Nothing Then
                    Dim newSize As Size = Me.currentFlyoutPane.FlyoutSize

                    If Me.IsVertical Then
                        newSize.Width = Me.DisplayRectangle.Width
                    Else
                        newSize.Height = Me.DisplayRectangle.Height
                    End If

                    Me.currentFlyoutPane.InternalSetFlyoutSize(newSize)

                    Me.flyoutSize = Me.Size
                End If
            End If

            MyBase.OnSizeChanged(e)

            If Me.Manager IsNot Nothing Then
                Me.Manager.DelayInvalidateOverlayControl()
            End If
        End Sub

        ''' <summary>
        ''' Returns the tracking fields to their initial values; it does not stop timers, change
        ''' visibility or detach handlers.
        ''' </summary>
        Friend Sub Reset()
            Me.currentFlyoutPane = Nothing
            Me._state = FlyoutState.Hidden

            Me.hotTrackTabPane = Nothing
            Me.mouseLeaveTime = DateTime.MaxValue
            Me.stepOffsetSize = Size.Empty
            Me.currentAnimationStep = 0
            Me.lastStep = 10
            Me.flyoutSize = Size.Empty

            Me.animationStepInterval = 0

            Me.checkActiveState = True
            Me.previousActiveControl = Nothing

            Me.isFirstHideTick = False
        End Sub

        ''' <summary>
        ''' A negative dimension along the dock axis means no flyout size was set, so the pane's
        ''' display size is used instead. The other axis spans the inner tab area, and the dock-axis
        ''' size is capped so that it plus a splitter fits: a vertical pane asking for 600 in an
        ''' area 500 wide with a 4 pixel splitter gets 496.
        ''' </summary>
        Private Sub UpdateFlyoutSizeFromPane()
            Dim pane As DockableControlPane = Me.currentFlyoutPane

            If pane Is Nothing Then
                Return
            End If

            Dim size As Size = pane.FlyoutSize
            Dim isVertical As Boolean = Me.IsVertical
            Dim splitterWidth As Integer = Me.Manager.SplitterBarWidth

            If isVertical AndAlso size.Width < 0 Then
                size.Width = pane.DisplaySize.Width
            ElseIf Not isVertical AndAlso size.Height < 0 Then
                size.Height = pane.DisplaySize.Height
            End If

            Dim clientBounds As Rectangle = Me.Manager.InnerUnpinnedTabAreaBounds

            If isVertical Then
                size.Height = clientBounds.Height
            Else
                size.Width = clientBounds.Width
            End If

            ' Subtract a splitter's width
            '
            If isVertical AndAlso size.Width > clientBounds.Width - splitterWidth Then
                size.Width = clientBounds.Width - splitterWidth
            ElseIf Not isVertical AndAlso size.Height > clientBounds.Height - splitterWidth Then
                size.Height = clientBounds.Height - splitterWidth
            End If

            Me.flyoutSize = size
        End Sub
        ''' <summary>
        ''' Recomputes the size from the pane, adds the splitter as ShowFlyoutPane does, and snaps
        ''' open without animation; it does nothing when no pane is shown.
        ''' </summary>
        Friend Sub ResynchronizeFlyoutSize()
            If Me.currentFlyoutPane Is Nothing Then
                Return
            End If

            Me.UpdateFlyoutSizeFromPane()

            If Me.IsVertical Then
                Me.flyoutSize.Width += Me.Manager.SplitterBarWidth
            Else
                Me.flyoutSize.Height += Me.Manager.SplitterBarWidth
            End If

            Me.ShowFlyoutImmediately()
        End Sub

#End Region 'Flyout Pane Methods

#End Region ' Methods

#Region "IDockingArea Interface"

        Private ReadOnly Property PriorityLevel() As Integer Implements IDockingArea.PriorityLevel
            Get
                ' should never be used
                Return 0
            End Get
        End Property

#End Region

#Region "ILayoutItem Members"

        ''' <summary>
        ''' Reports the flyout as invisible, with empty minimum and preferred sizes.
        ''' </summary>
        Private ReadOnly Property ILayoutItem_IsVisible() As Boolean Implements ILayoutItem.IsVisible
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property ILayoutItem_MinimumSize() As Size Implements ILayoutItem.MinimumSize
            Get
                Return Size.Empty
            End Get
        End Property

        Private ReadOnly Property ILayoutItem_PreferredSize() As Size Implements ILayoutItem.PreferredSize
            Get
                Return Size.Empty
            End Get
        End Property

#End Region

    End Class


#End Region ' AutoHideControl Class

#Region "AutoHideControlUIElement Class"

    ' New UI elements for the autohide and splitter bar types
    '
    Public Class AutoHideControlUIElement
        Inherits ControlUIElementBase

        Public Sub New(ByVal control As AutoHideControl, ByVal manager As UltraDockManager)
            MyBase.New(control, manager)
        End Sub

        Public ReadOnly Property Manager() As UltraDockManager
            Get
                Return TryCast(MyBase.UltraControl, UltraDockManager)
            End Get
        End Property
        Friend ReadOnly Property AutoHideControl() As AutoHideControl
            Get
                Return TryCast(MyBase.Control, AutoHideControl)
            End Get
        End Property

        ''' <summary>
        ''' The old children are kept so an existing splitter element can be reused. The splitter
        ''' bar is the only child, and none is added when no pane is shown or there is no manager.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Dim oldElements As UIElementsCollection = Me.ChildElements
            Me.childElementsCollection = Nothing
            ' Position any flyout pane splitter bar
            Dim flyoutPane As DockableControlPane = Me.AutoHideControl.FlyoutPane
            If flyoutPane IsNot Nothing AndAlso Me.Manager IsNot Nothing Then
                Dim workRect As Rectangle = Me.RectInsideBorders
                Me.PositionSplitterBar(workRect, flyoutPane, oldElements)
            End If
        End Sub
        ''' <summary>
        ''' No splitter is placed when the manager's splitter width is 0, and an existing element is
        ''' reused only if its orientation still matches.
        ''' </summary>
        Private Sub PositionSplitterBar(ByRef workRect As Rectangle, ByVal pane As DockableControlPane, ByVal oldElements As UIElementsCollection)
            Dim splitterWidth As Integer = pane.Manager.SplitterBarWidth
            If splitterWidth = 0 Then
                Return
            End If

            ' Get/create the splitter bar element -- use existing 
            ' element if possible
            ' 
            Dim isVerticalSplitterBar As Boolean = Me.AutoHideControl.IsVertical
            Dim splitterBar As AutoHideSplitterUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(AutoHideSplitterUIElement), True), AutoHideSplitterUIElement)
            If splitterBar Is Nothing OrElse splitterBar.IsVerticalSplitterBar <> isVerticalSplitterBar Then
                splitterBar = New AutoHideSplitterUIElement(Me, isVerticalSplitterBar)
            End If
            Dim point As Point
            ' The bar starts as a square of the splitter width and is stretched along the edge
            ' facing away from the tab area, matching DisplayRectangle. For a Left tab area, a
            ' work rectangle of (0, 0, 200, 400) and a width of 4, the bar is (196, 0, 4, 400) and
            ' the work rectangle shrinks to 196 wide. Case Else covers Top.
            Dim size As New Size(splitterWidth, splitterWidth)

            ' Position it and shrink the work rect accordingly
            Select Case Me.AutoHideControl.TabArea.Dock
                Case DockStyle.Bottom
                    point = workRect.Location
                    size.Width = workRect.Width
                    workRect.Height -= splitterWidth
                    workRect.Y += splitterWidth
                Case DockStyle.Left
                    point = New Point(workRect.Right - splitterWidth, workRect.Y)
                    size.Height = workRect.Height
                    workRect.Width -= splitterWidth
                Case DockStyle.Right
                    point = workRect.Location
                    size.Height = workRect.Height
                    workRect.Width -= splitterWidth
                    workRect.X += splitterWidth
                Case Else
                    point = New Point(workRect.X, workRect.Bottom - splitterWidth)
                    size.Width = workRect.Width
                    workRect.Height -= splitterWidth
            End Select

            splitterBar.Rect = New Rectangle(point, size)

            Me.ChildElements.Add(splitterBar)
        End Sub

    End Class

#End Region ' AutoHideControlUIElement Class

End Namespace
