Imports System.ComponentModel
Imports System.IO
Imports System.Security
Imports System.Security.Permissions

Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinDock

    Partial Public Class UltraDockManager
        Inherits UltraComponentControlManagerBase

    #Region "PrivateConstants"

        ' true if Windows XP and no classic rendering enabled in manifest resource

    #End Region 'PrivateConstants

    #Region "Variables Reset During Deserialization"

    #End Region ' Variables Reset During Deserialization

    #Region "InvokeProcessElement"
        ''' <summary>
        ''' pt is in screen coordinates and is mapped into each control separately. Child controls
        ''' are tried before the control's own elements, so the innermost control under the point
        ''' gets the first chance.
        ''' </summary>
        Private Function InvokeProcessElement(ByVal pt As Point, ByVal handler As FindElementHandler, ByVal ctl As Control) As Boolean

            If ctl Is Nothing Then Return False
            If Not ctl.Visible Then Return False
            If ctl.IsDisposed Then Return False

            Dim mappedPoint As Point = ctl.PointToClient(pt)

            ' Check if another child will handle the element
            Dim childControl As Control = Nothing

            Try
                Dim permission As New UIPermission(UIPermissionWindow.AllWindows)
                permission.Assert()

                ' If permission is refused, the whole search returns False rather than falling
                ' back to this control's own elements.
                childControl = ctl.GetChildAtPoint(mappedPoint)

            Catch ex As SecurityException
                ' SECREVIEW : BF 07/12/03 - This should not be called unless 
                ' permissions already granted.
                Return False
            End Try

            ' a dock control that belongs to another manager is not processed
            If TypeOf childControl Is DockControlBase AndAlso DirectCast(childControl, DockControlBase).Owner IsNot Me Then
                ' A dock control from another manager ends the search with False; this control's
                ' own elements are not tried as a fallback.
                Return False
            End If

            ' If the child handles the element, then return true
            If Me.InvokeProcessElement(pt, handler, childControl) Then Return True

            ' Get the element from the control itself
            Dim elementHandler As IUltraControlElement = TryCast(ctl, IUltraControlElement)
            If elementHandler Is Nothing Then Return False

            Dim mainUI As UIElement = elementHandler.MainUIElement
            If mainUI Is Nothing Then Return False

            Dim element As UIElement = mainUI.ElementFromPoint(mappedPoint)
            ' Offers the deepest element first and then walks up through its parents until the
            ' handler accepts one or the root is passed.
            Return Me.InvokeHandler(element, handler, ctl, pt)

        End Function

        Private Function InvokeHandler(ByVal element As UIElement, ByVal handler As FindElementHandler, ByVal ctl As Control, ByVal pt As Point) As Boolean

            ' If no element, then get out
            If element Is Nothing Then Return False

            ' Otherwise call the handler and communicate our results
            If handler(ctl, element, pt) Then Return True

            ' If all else fails, then try on the parent element
            Return Me.InvokeHandler(element.Parent, handler, ctl, pt)
        End Function

        Private Function DefaultFindElement(ByVal ctl As Control, ByVal element As UIElement, ByVal pt As Point) As Boolean

            ' Elements in other controls are rejected. Because every parent element belongs to the
            ' same control, the whole walk for that control returns False.
            If ctl IsNot Nothing AndAlso _
                Not TypeOf ctl Is FloatingWindowContainer AndAlso _
                Not TypeOf ctl Is DockControlBase Then Return False

            ' The first element accepted is the deepest one under the point, and the walk stops
            ' there.
            Me._elementFromPoint = element

            Return True

        End Function

    #End Region 'InvokeProcessElement

    #Region "Public Methods"

        ' AS 10/23/03
        Public Sub FlyIn()
            ' Unlike HideFlyoutPane, FlyIn(slide) passes slide through without checking
            ' AnimationEnabled; only this overload applies that setting.
            Me.FlyIn(Me.AnimationEnabled)
        End Sub

        ' AS 10/23/03
        Public Sub FlyIn(ByVal slide As Boolean)
            ' only hide the flyout if there is an autohide control
            If Me.AutoHideControl Is Nothing Then
                Exit Sub
            End If

            Me.AutoHideControl.HideFlyoutPane(slide, True)
        End Sub

        ' AS 11/18/03
        Public Function DockControls(ByVal controls As Control(), _
                                        ByVal location As DockedLocation, _
                                        ByVal paneStyle As ChildPaneStyle) As DockAreaPane

            ' make sure we have controls to attach
            If controls Is Nothing OrElse controls.Length = 0 Then Return Nothing

            ' make sure we have the host
            If Me.HostControl Is Nothing Then
                Throw New InvalidOperationException("Controls cannot be docked if the 'HostControl' has not been assigned.")
            End If

            ' make sure the enums are valid
            If Not [Enum].IsDefined(GetType(ChildPaneStyle), paneStyle) Then
                Throw New InvalidEnumArgumentException("paneStyle", CInt(paneStyle), GetType(ChildPaneStyle))
            End If

            If Not [Enum].IsDefined(GetType(DockedLocation), location) Then
                Throw New InvalidEnumArgumentException("location", CInt(location), GetType(DockedLocation))
            End If

            ' create arrays for the control panes
            Dim count As Integer = 0

            ' The first pass validates everything and counts the non-null entries before any pane
            ' is created, so an already docked control throws without leaving a partial dock area.
            For i As Integer = 0 To controls.Length - 1
                Dim currentControl As Control = controls(i)

                If currentControl Is Nothing Then Continue For

                ' if it is already docked, throw an exception - use dockcontrol instead
                If Me.ControlPanes.Contains(currentControl) Then
                    Throw New NotSupportedException("The 'CreateDockArea' method is only used with controls that are not already docked.")
                End If

                count += 1
            Next

            ' if the collection is empty, return nothing
            If count = 0 Then Return Nothing

            ' Null entries are skipped in both passes, so the array has exactly count slots.
            Dim resultIndex As Integer = 0
            Dim newControls As DockableControlPane() = New DockableControlPane(count - 1) {}

            For i As Integer = 0 To controls.Length - 1
                Dim currentControl As Control = controls(i)

                If currentControl Is Nothing Then Continue For

                ' Each pane's key is taken from the control's Name. The CType picks the overload
                ' whose first argument is a string.
                newControls(resultIndex) = New DockableControlPane(Nothing, currentControl.Name, currentControl)
                resultIndex += 1
            Next

            ' Create a new pane to dock these controls to
            Dim newArea As New DockAreaPane(location)
            newArea.ChildPaneStyle = paneStyle

            ' add the newly constructed controls
            newArea.Panes.AddRange(newControls)

            ' and add the area to the dock areas
            Me.DockAreas.Add(newArea)

            Return newArea
        End Function

    #End Region ' Public Methods

    #Region "Internal Methods"

        ' SSP 4/21/06 BR11715
        ' 
        Friend Function PaneFromId(ByVal id As Guid) As DockablePaneBase
            Return Me.FindPaneWithCriteria(id.ToString(), _
                                            New DoesPaneMeetCriteria(AddressOf Me.DoesPaneIdMatch))
        End Function

        Friend Sub PaneAdded(ByVal pane As DockablePaneBase)
            ' do nothing during deserialization
            If Me.IsInitializing OrElse pane.IsBeingRepositioned Then
                Return
            End If

            Me.UpdatePanesCollection()

            ' prevent a bunch of layouts on the host
            Dim alreadyUpdating As Boolean = Me.IsUpdating

            ' BeginUpdate/EndUpdate is paired only when no update was already running, so a nested
            ' call never ends an outer update.
            If Not alreadyUpdating Then
                Me.BeginUpdate()
            End If

            Me.SuspendHostControlLayout()

            ' JJD 11/04/04
            ' Process recursively into group panes 
            Me.SetupPaneControl(pane)

            Me.ResumeHostControlLayout()

            If Not alreadyUpdating Then
                Me.EndUpdate()
            End If

            ' JDP 11/17/05
            Me.EnsurePaneContainerHasActiveControl(pane)
        End Sub

        ' JDP 11/17/05
        Private Sub EnsurePaneContainerHasActiveControl(ByVal pane As DockablePaneBase)

            Dim paneControl As Control = pane.ContainingControl
            If (paneControl Is Nothing) Then
                Return
            End If

            Try
                Dim permission As New UIPermission(UIPermissionWindow.AllWindows)
                permission.Assert()

                Dim paneForm As Form = paneControl.FindForm()
                Dim paneContainer As IContainerControl = paneControl.GetContainerControl()
                ' The pane is activated only if its form is the active form and its container has
                ' no active control. If permission is refused, nothing is activated.
                If (paneContainer IsNot Nothing AndAlso _
                    paneForm Is Form.ActiveForm AndAlso _
                    paneContainer.ActiveControl Is Nothing) Then

                    pane.Activate()

                End If
            Catch ex As SecurityException
            End Try

        End Sub

        Friend Sub PaneRemoved(ByVal pane As DockablePaneBase)
            ' do nothing during deserialization
            If Me.IsInitializing OrElse pane.IsBeingRepositioned Then
                Return
            End If

            Me.UpdatePanesCollection()
            Me.InternalPaneRemoved(pane)

            ' A control pane that is still in ControlPanes keeps its control. Otherwise the
            ' control is detached and all remaining control panes are re-bound to this manager.
            If Not (TypeOf pane Is DockableControlPane AndAlso DirectCast(Me.ControlPanes, KeyedSubObjectsCollectionBase).Contains(pane)) Then
                pane.InitControl(Nothing)
                Me.ResetControlPaneManager()
            End If
        End Sub

        ' JJD 11/04/04 - Added
        Private Sub ResetControlPaneManager()
            For Each pane As DockableControlPane In Me.ControlPanes
                pane.InitControl(Me)
            Next

        End Sub

        Private Sub RemoveDockAreaContainer(ByVal dockArea As DockAreaPane)
            Dim container As WindowDockingArea = dockArea.Container

            If container IsNot Nothing Then
                ' The floating parent is read before the container is destroyed, because it cannot
                ' be found afterwards.
                Dim parent As FloatingWindowContainer = TryCast(Me.GetParent(container), FloatingWindowContainer)

                container.DockAreaPane = Nothing
                dockArea.Container = Nothing

                Me.RemoveContextMenu(container)
                Me.WindowDockingAreas.Remove(container)

                Me.DestroyControl(container)

                ' The floating window is removed and disposed only when the dock area was hosted
                ' in one.
                If parent IsNot Nothing Then
                    Me.FloatingWindows.Remove(parent)
                    parent.Dispose()
                End If
            End If
        End Sub

        Private Sub InternalPaneRemoved(ByVal pane As DockablePaneBase)

            ' JJD 11/04/04 
            ' Remove descendents recursively when a group pane is removed
            ' from roots's collection
            If TypeOf pane Is DockableGroupPane Then
                Dim groupPane As DockableGroupPane = DirectCast(pane, DockableGroupPane)

                For Each childPane As DockablePaneBase In groupPane.Panes
                    ' The saved parent that is cleared is chosen by the removed group's state:
                    ' floating groups clear ParentFloating and docked groups clear ParentDocked.
                    If pane.DockedState = DockedState.Floating Then
                        childPane.SetParentFloating(Nothing)
                    Else
                        childPane.SetParentDocked(Nothing)
                    End If
                    Me.InternalPaneRemoved(childPane)
                Next

                Dim isBeingRepositioned As Boolean = groupPane.IsBeingRepositioned

                ' The flag is restored to its previous value rather than to False, so a reposition
                ' that was already in progress on this group is not cut short.
                groupPane.IsBeingRepositioned = True
                groupPane.Panes.Clear()
                groupPane.IsBeingRepositioned = isBeingRepositioned

                If TypeOf pane Is DockAreaPane Then
                    Me.RemoveDockAreaContainer(DirectCast(pane, DockAreaPane))

                    ' AS 3/21/05 BR02880
                    ' Update the fill window if necessary
                    Me.VerifyFillPane(False)
                End If

            ElseIf TypeOf pane Is DockableControlPane Then
                Dim controlPane As DockableControlPane = CType(pane, DockableControlPane)

                If controlPane.Container IsNot Nothing Then
                    ' The window is moved under the auto-hide control and hidden rather than
                    ' destroyed, so the control pane keeps its container.
                    Me.ReparentControl(controlPane.Container, Me.AutoHideControl)

                    ' SSP BR02932
                    ' Set the Visible property of the window directly.
                    controlPane.Container.Visible = False
                End If
            End If

        End Sub

        ' AS 9/25/06 TabGroupPane
        Friend Sub ControlPaneRemoved(ByVal pane As DockableControlPane)
            ' if the manager is uninitialized then bail.
            If Me.IsInitializing OrElse Me.initializingCollections Then Return

            ' AS 5/15/06 BR12278
            If pane.IsUnpinned Then
                ' The pane is pinned before it is removed from its parent so that it is no longer
                ' held by an unpinned tab area.
                pane.Pin()
            End If

            ' remove from its parent - do this before setting its
            ' parent to null- that resets the pane to unpinned state.
            If pane.Parent IsNot Nothing Then
                pane.Parent.Panes.Remove(pane)
            End If

            Me.RemoveControlPaneContainer(pane)

            ' clear the record of its previous parent
            pane.SetParentDocked(Nothing)
            pane.SetParentFloating(Nothing)

            ' disassociate the control from the manager
            pane.InitControl(Nothing)

        End Sub

        ' AS 9/25/06 TabGroupPane
        Private Sub RemoveControlPaneContainer(ByVal pane As DockableControlPane)
            Dim container As DockableWindow = pane.Container

            If container IsNot Nothing Then
                Me.RemoveContextMenu(container)
                ' Unregistered before it is destroyed, so DockableWindows never holds a destroyed
                ' window.
                Me.DockableWindows.Remove(container)
                pane.Container = Nothing
                Me.DestroyControl(container)
            End If
        End Sub

        ' AS 9/19/06 InDocument Fly Windows
        ''' <summary>
        ''' Displays the pane in the unpinned display area.
        ''' </summary>
        Friend Sub ShowFlyoutPane(ByVal pane As DockableControlPane, ByVal forceFocus As Boolean, ByVal slide As Boolean, ByVal honorActiveState As DefaultableBoolean)
            ' validate the arg
            If pane Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_17"))
            End If

            ' find the associated area
            Dim area As UnpinnedTabArea = Me.GetUnpinnedAreaForPane(pane)

            ' Sliding happens only if both the caller asks for it and AnimationEnabled is set.
            Me.AutoHideControl.ShowFlyoutPane(pane, area, slide AndAlso Me.AnimationEnabled, honorActiveState)

            ' SSP 9/19/06 - IB2_ScrollForTabsAndFix3RowsMore
            ' Activate the flyout pane if ForceFocus is set to true.
            ' 
            If forceFocus AndAlso IsFlyoutPane(pane) Then
                pane.Activate()
            End If
        End Sub

        ' AS 9/19/06 InDocument Fly Windows
        ''' <summary>
        ''' Displays the pane in the unpinned display area.
        ''' </summary>
        Friend Sub ShowFlyoutPane(ByVal pane As DockableControlPane, ByVal forceFocus As Boolean, ByVal slide As Boolean)
            ' Forcing focus also makes the flyout honour the active state; otherwise the flyout
            ' decides.
            Dim honorActiveState As DefaultableBoolean = If(forceFocus, DefaultableBoolean.True, DefaultableBoolean.Default)
            Me.ShowFlyoutPane(pane, forceFocus, slide, honorActiveState)
        End Sub

        ' SSP 9/19/06 - IB2_ScrollForTabsAndFix3RowsMore
        ' 
        Friend Function IsFlyoutPane(ByVal pane As DockableControlPane) As Boolean
            If Me.AutoHideControl Is Nothing Then
                Return False
            End If

            Return Me.AutoHideControl.IsPaneDisplayed(pane)
        End Function

        ' AS 9/19/06 InDocument Fly Windows
        Friend Sub HideFlyoutPane(ByVal slide As Boolean)
            ' only hide the flyout if there is an autohide control
            If Me.AutoHideControl IsNot Nothing Then
                Me.AutoHideControl.HideFlyoutPane(slide AndAlso Me.AnimationEnabled)
            End If
        End Sub

        ' SSP 4/25/06 BR11603
        ' 
        Friend Sub PinPane(ByVal pane As DockableControlPane)
            If Not pane.IsUnpinned Then Return

            ' Same pattern as isUnpinning: the flag is true only inside this Try and is cleared in
            ' the Finally.
            Me.isPinning = True
            Try
                ' AS 4/10/07 BR21655
                Me.HideFlyoutPane(False)

                ' The flyout has already been hidden without animation, so the container can go
                ' back under its parent's control straight away. Dock is reset to None, and
                ' visibility follows the pane's own IsVisible.
                Me.ReparentControl(pane.Container, pane.Parent.ContainingControl)
                If pane.Container IsNot Nothing Then
                    pane.Container.Dock = DockStyle.None
                    pane.Container.Visible = pane.IsVisible
                End If

                ' The pane is removed from the unpinned tab area only after its container has been
                ' returned to the docked layout.
                Dim area As UnpinnedTabArea = Me.GetUnpinnedAreaForPane(pane)
                area.RemoveUnpinnedPane(pane)

            Finally
                Me.isPinning = False
            End Try
        End Sub

        ' SSP 5/11/05 BR03896
        ' Added UnpinPane.
        ' 
        Friend Sub UnpinPane(ByVal pane As DockableControlPane)
            If pane.IsUnpinned Then Return

            ' floating panes cannot be unpinned
            If pane.DockedState = DockedState.Floating Then
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_45"))
            End If

            ' The flag is true only while this method runs; the Finally clears it even if a step
            ' throws.
            Me.isUnpinning = True
            Try
                Dim tabArea As UnpinnedTabArea = Me.GetUnpinnedAreaForPane(pane)

                tabArea.AddUnpinnedPane(pane)

                If pane.IsActive Then
                End If

                ' AS 9/20/06 - IB2_ScrollForTabsAndFix3RowsMore
                ' Reset the container visibility so that an unpinned pane does not
                ' remain visible at design time.
                ' 
                pane.Container.Visible = False

                ' The container is hidden before it is moved under the auto-hide control, so it
                ' does not appear there on its own.
                Me.ReparentControl(pane.Container, Me.AutoHideControl)

                ' During a group unpin only the pane chosen in BeginGroupUnpin is shown in the
                ' flyout. When no pane was chosen, each unpinned pane is shown as it arrives.
                If Object.ReferenceEquals(pane, Me.unpinnedPaneToDisplay) OrElse Me.unpinnedPaneToDisplay Is Nothing Then

                    ' AS 9/19/06 InDocument Fly Windows
                    Me.ShowFlyoutPane(pane, False, False)

                    ' AS 10/11/06 BR16625
                Else


                    ' A different pane is being unpinned, so the flyout is hidden unless it
                    ' already shows the chosen pane.
                    If Not Object.ReferenceEquals(Me.FlyoutPane, Me.unpinnedPaneToDisplay) Then
                        Me.HideFlyoutPane(False)
                    End If
                End If

            Finally
                Me.isUnpinning = False
            End Try
        End Sub

        Friend Sub BeginGroupUnpin(ByVal group As DockableGroupPane)
            ' Only one group can be unpinned at a time; nested calls are ignored until
            ' EndGroupUnpin is called with the same group.
            If Me.groupBeingUnpinned IsNot Nothing Then Return

            Me.SuspendHostControlLayout()

            Me.groupBeingUnpinned = group

            ' SSP 7/7/06 BR13865
            ' If the active pane is the child of the group that's about to get unpinned,
            ' then make it the unpinned pane to display in the flyout. Otherwise
            ' it would display the selected child tab in the group as the flyout.
            ' 
            If group.IsActive Then
                ' When the group is active, the active pane wins over the group's selected tab, so
                ' the pane the user was working in is the one that flies out.
                Me.unpinnedPaneToDisplay = Me.ActivePane
            Else
                Dim pane As DockablePaneBase = group.SelectedTabPane

                ' SSP 5/15/06 BR12557
                ' If the selected pane is a group pane, use its selected pane
                ' until a control pane is reached.
                ' 
                While TypeOf pane Is DockableGroupPane
                    ' Descend through nested groups' selected tabs until a non-group pane or
                    ' Nothing is reached.
                    pane = DirectCast(pane, DockableGroupPane).SelectedTabPane
                End While

                ' Nothing here means no single pane was chosen, and UnpinPane then shows each pane
                ' in turn.
                Me.unpinnedPaneToDisplay = TryCast(pane, DockableControlPane)
            End If
        End Sub

        Friend Sub EndGroupUnpin(ByVal group As DockableGroupPane)
            If Not Object.ReferenceEquals(Me.groupBeingUnpinned, group) Then Return

            Me.groupBeingUnpinned = Nothing
            Me.unpinnedPaneToDisplay = Nothing
            ' Balances the SuspendHostControlLayout in BeginGroupUnpin; it runs only for the
            ' matching group.
            Me.ResumeHostControlLayout()
        End Sub

        ' AS 8/18/06 AppStyling
        ''' <summary>
        ''' Called when the group pane is about to be pinned.
        ''' </summary>
        Friend Sub BeginGroupPin(ByVal group As DockableGroupPane)
            ' if we already started processing the group then bail
            If Me.groupBeingPinned IsNot Nothing Then Return

            Me.SuspendHostControlLayout()

            ' record that we started processing the group
            Me.groupBeingPinned = group
            ' The flyout pane is captured before pinning, because pinning hides the flyout.
            Me.pinnedPaneToDisplay = Me.FlyoutPane
        End Sub

        ' AS 8/18/06 AppStyling
        ''' <summary>
        ''' Called when the group pane has been pinned.
        ''' </summary>
        Friend Sub EndGroupPin(ByVal group As DockableGroupPane)
            ' if we haven't begun processing this group then bail
            If Not Object.ReferenceEquals(Me.groupBeingPinned, group) Then Return

            ' AS 8/25/06 BR15086
            ' After the pinning operation, if the pinned pane to display is visible
            ' then activate the pane we were displaying.
            '
            If Me.pinnedPaneToDisplay IsNot Nothing AndAlso Me.pinnedPaneToDisplay.IsVisible Then
                ' A hidden pane is not activated.
                Me.pinnedPaneToDisplay.Activate()
            End If

            Me.groupBeingPinned = Nothing
            Me.pinnedPaneToDisplay = Nothing

            Me.ResumeHostControlLayout()
        End Sub

        ' AS 9/28/06 Optimization
        Friend Function GetPaneUIElement(ByVal pane As DockablePaneBase, ByVal ignoreControlPaneContainer As Boolean) As PaneUIElement
            If pane Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_46"))
            End If

            Dim paneElement As PaneUIElement = Nothing

            Dim paneControl As IUltraControlElement = Nothing

            ' if the pane has a container then see if that container has the 
            ' element for the pane
            If TypeOf pane Is DockableControlPane AndAlso Not ignoreControlPaneContainer Then
                ' A control pane's element lives in its own container. Groups such as tab groups
                ' and split groups are drawn by the dock area's control.
                paneControl = pane.ContainingControl
            Else
                ' Get the dock area pane which will have the element
                ' for a group pane (e.g. tabgroup or a split bar)
                '
                Dim dockArea As DockAreaPane = pane.DockAreaPane
                If dockArea IsNot Nothing Then
                    paneControl = dockArea.ContainingControl
                End If
            End If

            ' AS 11/11/04 WTB1095
            ' If we have a control for the pane then find the element within the control
            If paneControl IsNot Nothing Then
                Dim mainUI As UIElement = paneControl.MainUIElement

                If mainUI IsNot Nothing Then
                    ' SSP 1/6/05 BR01683 BR01114
                    ' The GetDescendant method looks only one level deep, so use
                    ' CustomGetDescendant.
                    '
                    paneElement = TryCast(Me.CustomGetDescendant(mainUI, GetType(PaneUIElement), pane), PaneUIElement)
                End If
            End If

            ' Nothing when there is no control, no main element, or no element with this pane as
            ' context.
            Return paneElement
        End Function

        ''' <summary>
        ''' Custom function to get a descendant element with a specified context. 
        ''' Unlike the UIElement.GetDescendant function this will look beyond
        ''' the immediate children so it can be used to find a PaneUIElement 
        ''' anywhere within the control's element.
        ''' </summary>
        Private Function CustomGetDescendant(ByVal element As UIElement, ByVal typeToFind As Type, ByVal context As Object) As UIElement
            ' use a custom function since we need to look below
            ' the immediate children. for example, if looking for
            ' a pane element we want to make sure we don't get a
            ' parent container element
            '
            Dim elementType As Type = element.GetType()

            ' Depth-first search in child order: the element itself is tested first, and the first
            ' match found is returned.
            If typeToFind Is elementType OrElse elementType.IsSubclassOf(typeToFind) Then
                If element.HasContext(context, False) Then
                    Return element
                End If
            End If

            For i As Integer = 0 To element.ChildElements.Count - 1
                Dim child As UIElement = Me.CustomGetDescendant(element.ChildElements(i), typeToFind, context)

                If child IsNot Nothing Then
                    Return child
                End If
            Next

            Return Nothing
        End Function

        ' AS 9/28/06 App Styling
        ' Moved code out of the element and into the manager.
        '
        ' JDP 1/17/03
        ' This method resolves the AppearanceData for the splitter bars of 
        ' the host control.
        ' 
        Friend Sub ResolveSplitterBarAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal barOrientation As System.Windows.Forms.Orientation)
            Dim office2003 As Boolean = Me.WindowStyle = WindowStyle.Office2003
            Dim vs2005 As Boolean = (Me.WindowStyle = WindowStyle.VisualStudio2005)

            ' Explicit appearance is merged first. The defaults below fill only properties that
            ' are still unset and were requested. Clearing a flag in requestedProps tells the
            ' caller that the property is resolved.
            If Me.HasSplitterBarAppearance Then
                Me.SplitterBarAppearance.MergeData(appearance, requestedProps)
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) AndAlso (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                If office2003 Then
                    appearance.BackColor = Me.MSColors.OutlookNavPaneLabelItemGradientLight
                Else
                    appearance.BackColor = SystemColors.Control
                End If

                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) AndAlso (requestedProps And AppearancePropFlags.BorderColor) <> 0 Then
                ' Only two window styles give a default border colour; for the others the
                ' BorderColor flag stays in requestedProps.
                If office2003 OrElse vs2005 Then
                    appearance.BorderColor = Me.MSColors.ToolBorder
                    requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
                End If
            End If

            ' Copies BackColor, so this step must stay after the BackColor step.
            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) AndAlso (requestedProps And AppearancePropFlags.BorderColor3DBase) <> 0 Then
                ' AS 4/29/06 AppStyling
                appearance.BorderColor3DBase = appearance.BackColor
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
            End If
        End Sub

        ' AS 9/28/06 App Styling
        ' Moved code out of the element and into the manager.
        '
        ' JDP 1/22/03
        ' This method resolves the AppearanceData for the unpinned tab area 
        ' of the host control.
        ' 
        Friend Sub ResolveUnpinnedTabAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.HasUnpinnedTabAreaAppearance Then
                Me.UnpinnedTabAreaAppearance.MergeData(appearance, requestedProps)
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) AndAlso (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                Dim baseColor As Color = SystemColors.Control
                ' Lightens the control colour and caps brightness at 1. For example, 0.5 becomes
                ' about 0.531, while 0.95 would pass 1 and is clamped.
                Dim brightness As Single = CSng(Math.Min(baseColor.GetBrightness() * 1.0627451F, 1.0F))

                appearance.BackColor = XPItemColor.ColorFromHLS(baseColor.GetHue(), brightness, baseColor.GetSaturation())
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            ' Copies BackColor, so this step must follow the BackColor default above.
            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) AndAlso (requestedProps And AppearancePropFlags.BorderColor3DBase) <> 0 Then
                ' AS 4/29/06 AppStyling
                appearance.BorderColor3DBase = appearance.BackColor
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
            End If

            If Me.WindowStyle = WindowStyle.Office2003 Then
                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) AndAlso (requestedProps And AppearancePropFlags.BackGradientStyle) <> 0 Then
                    appearance.BackGradientStyle = GradientStyle.None
                End If
            End If
        End Sub

        Friend Function GetPaneButtonImage(ByVal button As PaneButton, ByVal pane As DockablePaneBase) As Image
            Dim actualButton As PaneButtonImage, fileName As String

            Select Case button
                Case PaneButton.Maximize
                    If pane.MaximizedResolved Then
                        If Me.IsVCStyleCaption Then
                            fileName = "ExpandButtonVC.ico"

                            If pane.HasVerticalCaption Then
                                actualButton = PaneButtonImage.VCExpandRight
                            Else
                                actualButton = PaneButtonImage.VCExpandDown
                            End If
                        Else
                            actualButton = PaneButtonImage.Restore
                            fileName = "RestoreButton.ico"
                        End If
                    Else
                        If Me.IsVCStyleCaption Then
                            fileName = "ExpandButtonVC.ico"

                            If pane.HasVerticalCaption Then
                                actualButton = PaneButtonImage.VCExpandLeft
                            Else
                                actualButton = PaneButtonImage.VCExpandUp
                            End If
                        Else
                            actualButton = PaneButtonImage.Maximize
                            fileName = "MaximizeButton.ico"
                        End If
                    End If
                    Exit Select
                Case PaneButton.Minimize
                    If Me.IsVCStyleCaption Then
                        fileName = "ExpandButtonVC.ico"

                        If pane.HasVerticalCaption Then
                            actualButton = PaneButtonImage.VCExpandLeft
                        Else
                            actualButton = PaneButtonImage.VCExpandUp
                        End If
                    ElseIf pane.Minimized Then
                        actualButton = PaneButtonImage.Restore
                        fileName = "RestoreButton.ico"
                    Else
                        actualButton = PaneButtonImage.Minimize
                        fileName = "MinimizeButton.ico"
                    End If
                    Exit Select
                Case PaneButton.Pin
                    If pane.IsUnpinned Then
                        actualButton = PaneButtonImage.Unpin
                        fileName = "UnpinButton.ico"
                    Else
                        actualButton = PaneButtonImage.Pin
                        fileName = "PinButton.ico"
                    End If
                    Exit Select
                Case PaneButton.Menu
                    actualButton = PaneButtonImage.Menu
                    fileName = "MenuButton.ico"
                    Exit Select
                Case Else
                    If Me.IsVCStyleCaption Then
                        actualButton = PaneButtonImage.VCClose
                        fileName = "CloseButtonVC.ico"
                    Else
                        actualButton = PaneButtonImage.Close

                        ' AS 8/18/06 AppStyling
                        ' Use the XP close image only when themes are active.
                        '
                        If isXP AndAlso XPThemes.ThemesSupported AndAlso XPThemes.AppControlsThemeThemed AndAlso XPThemes.IsThemeActive Then
                            fileName = "CloseButtonXP.ico"
                        Else
                            fileName = "CloseButton.ico"
                        End If
                    End If
                    Exit Select
            End Select

            ' The cache is keyed by the image slot, not by the file name. Both close files share
            ' the Close slot, so whichever one loads first is returned from then on.
            Dim index As Integer = CInt(actualButton)
            Dim numItems As Integer

            ' First time init.
            If Me.paneButtonImages Is Nothing Then
                ' Sizing by the number of enum values assumes PaneButtonImage values run from 0
                ' with no gaps, since the value itself is used as the array index.
                numItems = [Enum].GetValues((GetType(PaneButtonImage))).Length

                Me.paneButtonImages = New Image(numItems - 1) {}
                Me.paneButtonImageStreams = New Stream(numItems - 1) {}
            End If

            ' load the appropriate image if not already loaded
            If Me.paneButtonImages(index) Is Nothing Then
                Dim buttonImageStream As Stream = GetType(UltraDockManager).Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, fileName)

                ' The stream is kept for the life of the image because an Image created with
                ' FromStream needs its source stream to stay open.
                Me.paneButtonImageStreams(index) = buttonImageStream
                Me.paneButtonImages(index) = Image.FromStream(buttonImageStream)

                ' The four VC expand images all load from one file. The rotation or flip is
                ' applied once, on first load, and the cached image stays rotated. VCExpandUp is
                ' the unrotated base.
                Select Case actualButton
                    Case PaneButtonImage.VCExpandUp
                        Exit Select
                    Case PaneButtonImage.VCExpandDown
                        Me.paneButtonImages(index).RotateFlip(RotateFlipType.RotateNoneFlipY)
                        Exit Select
                    Case PaneButtonImage.VCExpandLeft
                        Me.paneButtonImages(index).RotateFlip(RotateFlipType.Rotate270FlipY)
                        Exit Select
                    Case PaneButtonImage.VCExpandRight
                        Me.paneButtonImages(index).RotateFlip(RotateFlipType.Rotate90FlipNone)
                        Exit Select
                End Select
            End If

            ' The same Image instance is returned on every call for this slot, so callers share
            ' it.
            Return Me.paneButtonImages(index)
        End Function

        ' AS 9/25/06 App Styling and Reparenting
        Friend Sub RepositionPane(ByVal paneToReposition As DockablePaneBase, ByVal newParent As DockableGroupPane, ByVal index As Integer, ByVal flatten As Boolean, ByVal removeUnused As Boolean)
            ' when we do not flatten, we do not simply move the areapane. 
            ' instead we create a new grouppane to hold the panes of the areapane. 
            If TypeOf paneToReposition Is DockAreaPane AndAlso Not flatten Then
                ' Without flatten, the dock area itself is not moved. A new group copies its
                ' settings and takes its children, and the emptied area is left for
                ' RemoveUnreferencedDockAreas.
                Dim dockAreaClone As DockableGroupPane = New DockableGroupPane
                dockAreaClone.InitializeFrom(paneToReposition, PropertyCategories.All)

                Dim dockArea As DockAreaPane = DirectCast(paneToReposition, DockAreaPane)
                newParent.Panes.Insert(dockAreaClone, index)

                ' then we need to add the panes of the dockarea to the newly created group pane
                ' instead of the dockarea
                For i As Integer = dockArea.Panes.Count - 1 To 0 Step -1
                    Dim pane As DockablePaneBase = dockArea.Panes(i)
                    MovePanes(pane, dockAreaClone, 0, flatten)
                Next
            Else
                MovePanes(paneToReposition, newParent, index, flatten)
            End If

            ' Empty dock areas left behind by the move are removed only when the caller asks for
            ' it.
            If removeUnused Then
                Me.RemoveUnreferencedDockAreas()
            End If
        End Sub

        ' AS 11/18/03
        Friend Sub MovePanes(ByVal pane As DockablePaneBase, ByVal newParent As DockableGroupPane, ByVal index As Integer, ByVal flatten As Boolean)
            MovePanes(pane, newParent, index, flatten, False)
        End Sub

        ' SSP 5/10/07 BR22675
        ' Added includeHiddenPanes parameter.
        ' When dragging tabs over the tabs, we can have hidden panes. 
        '
        Private Sub MovePanes(ByVal pane As DockablePaneBase, ByVal newParent As DockableGroupPane, ByVal index As Integer, ByVal flatten As Boolean, ByVal includeHiddenPanes As Boolean)
            ' skip if the pane is not to be considered for positioning
            If Not includeHiddenPanes Then
                ' Only this entry point honours includeHiddenPanes. Children are moved through the
                ' four-argument overload, so hidden children are still skipped.
                If pane.Closed OrElse pane.IsUnpinned Then Return
            End If

            ' AS 11/29/06 App Styling
            ' Remove control panes from their current parent.
            '
            If pane.Parent IsNot Nothing AndAlso TypeOf pane Is DockableControlPane Then
                ' SSP 12/2/05 BR08076
                ' 
                pane.IsBeingRepositioned = True

                ' An index of -1 means the pane keeps its current position; that position is read
                ' from the old parent before the removal below.
                If index = -1 Then
                    index = pane.Parent.Panes.IndexOf(DirectCast(pane, IKeyedSubObject))
                End If

                ' IsBeingRepositioned is set on the pane during the removal so that PaneRemoved
                ' returns early and does not detach the control or reset the manager.
                pane.Parent.Panes.Remove(pane)
                pane.IsBeingRepositioned = False
            End If

            ' AS 11/29/06 - TFS17431
            ' if there is still no index, the pane will be first in the new group's
            ' panes collection.
            '
            If index = -1 Then index = 0

            ' JDP 12/13/02
            ' Check that the pane is actually a control pane.
            If TypeOf pane Is DockableControlPane Then
                newParent.Panes.Insert(pane, index)

                ' JJD 11/04/04
                ' Nest a clone of the group pane if requested
                ' otherwise put children directly into newParent
            ElseIf TypeOf pane Is DockableGroupPane AndAlso DirectCast(pane, DockableGroupPane).HasChildControlPane(True) Then
                Dim oldParent As DockableGroupPane
                Dim newGroup As DockableGroupPane

                ' When flattening, the children go straight into newParent at its front instead of
                ' at index, and the old group is left in place.
                If flatten Then
                    oldParent = DirectCast(pane, DockableGroupPane)
                    newGroup = newParent
                Else
                    oldParent = DirectCast(pane, DockableGroupPane)
                    newGroup = TryCast(DirectCast(pane, ICloneable).Clone(), DockableGroupPane)
                    ' SSP 12/3/04
                    ' Set AutomaticallyGenerated to true.
                    newGroup.AutomaticallyGenerated = True
                    newParent.Panes.Insert(newGroup, index)
                End If

                ' cycle through child panes backwards so we can always remove
                ' the child at 0
                For i As Integer = oldParent.Panes.Count - 1 To 0 Step -1
                    ' Every child is inserted at 0 while walking backwards, which keeps the
                    ' original order. For example, [A, B, C] goes in as C, then B, then A, giving
                    ' [A, B, C].
                    Dim childPane As DockablePaneBase = oldParent.Panes(i)

                    Me.MovePanes(childPane, newGroup, 0, flatten)
                Next
            End If
        End Sub

        ' JJD 10/21/04
        Private Sub TogglePanes(ByVal pane As DockablePaneBase, ByVal floatPane As Boolean)
            ' SSP 5/11/05 BR03896
            ' Added code for unpinned pane.
            ' 
            ' if the pane is closed, bail
            If pane.Closed OrElse pane.IsUnpinned Then Return

            Dim wasLayoutSuspended As Boolean = Me.IsLayoutSuspended

            If Not wasLayoutSuspended Then
                Me.SuspendLayout()
            End If

            Dim groupPane As DockableGroupPane = TryCast(pane, DockableGroupPane)

            ' if its a groupPane, iterate through the children, if not its a control pane, so just do it. 
            If groupPane IsNot Nothing Then
                ' If no child has a parent in the state we are toggling to,
                ' we don't want to toggle the state of the group pane.
                If floatPane AndAlso groupPane.HasControlPaneWithFloatingParent OrElse Not floatPane AndAlso groupPane.HasControlPaneWithDockedParent Then
                    ' Index of the next child to process; it advances only past group panes, which
                    ' remain in this collection.
                    Dim currGroup As Integer = 0

                    ' loop backwards so we always process the child at the current position
                    For i As Integer = groupPane.Panes.Count - 1 To 0 Step -1
                        ' The loop counter is only a count of children; the child actually
                        ' processed is Panes(currGroup). A toggled control child leaves this
                        ' group, so the next child moves into the same slot. A group child stays,
                        ' so the slot moves past it. For example, with [C1, G, C2], C1 is read at
                        ' 0, then G at 0, then C2 at 1. The count is taken once before the loop,
                        ' so this relies on each toggled control child leaving the group.
                        Dim childPane As DockablePaneBase = groupPane.Panes(currGroup)

                        ' JJD 1/3/06 
                        ' Group panes stay in place, so move on to the next
                        ' position for the following child.
                        If TypeOf childPane Is DockableGroupPane Then
                            ' SSP 2/27/07 BR20024
                            currGroup += 1
                        End If

                        ' Now we toggle each child pane
                        TogglePanes(childPane, floatPane)
                    Next
                End If
            ElseIf TypeOf pane Is DockableControlPane Then
                ' JJD 1/5/06 BR08966
                ' Since group panes will implicitly toggle their children
                ' we only need to call movepanes for control panes
                If floatPane AndAlso Not pane.ParentFloating Is Nothing Then

                    MovePanes(pane, pane.ParentFloating, pane.ParentFloatingIndex, False)
                ElseIf Not floatPane AndAlso Not pane.ParentDocked Is Nothing Then
                    MovePanes(pane, pane.ParentDocked, pane.ParentDockedIndex, False)
                End If
            End If

            If Not wasLayoutSuspended Then
                Me.ResumeLayout()
            End If
        End Sub

        ' SSP BR06480 11/09/05
        ' Added DoesPaneHaveFloatingParent.
        ' 
        Private Function DoesPaneHaveFloatingParent(ByVal paneToCheck As DockablePaneBase, ByVal pane As Object) As Boolean
            If paneToCheck Is pane Then
                Return False
            End If

            Return paneToCheck.ParentFloating Is CType(pane, DockablePaneBase).ParentFloating
        End Function

        ' AS 11/18/03
        Friend Sub FloatPane(ByVal pane As DockablePaneBase, ByVal toggleState As Boolean, ByVal bounds As Rectangle)
            ' SSP 5/11/05 BR03896
            ' Added code for unpinned pane.
            ' 
            ' if the pane is closed or unpinned, bail
            If pane.Closed OrElse pane.IsUnpinned Then Return

            ' JJD 1/10/06
            ' Turn off MDI state if a control pane is floating
            If TypeOf pane Is DockableControlPane AndAlso _
                DirectCast(pane, DockableControlPane).IsMdiChild Then

                ' A floating control pane cannot stay an MDI child.
                DirectCast(pane, DockableControlPane).IsMdiChild = False
            End If

            Dim oldPaneAsGroup As DockableGroupPane = TryCast(pane, DockableGroupPane)

            ' AS 12/9/05
            pane.StoreCurrentIndexes()

            ' JJD 1/3/06
            ' If a group pane is being floated and none of the children
            ' are allowed to be floated we need to abort the process 
            If oldPaneAsGroup IsNot Nothing AndAlso Not oldPaneAsGroup.HasChildControlPane(True) Then
                ' JJD 1/4/06 - Added localized string
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_47"))
            End If

            ' SSP 12/8/05 BR08133
            ' 
            If toggleState AndAlso _
                Not oldPaneAsGroup Is Nothing AndAlso _
                Not oldPaneAsGroup.HasControlPaneWithFloatingParent Then
                ' SSP 1/13/06 BR09040
                ' 
                toggleState = False
            End If

            ' SSP BR06480 11/09/05
            ' If the pane being floated is a control pane and its parent is null then 
            ' don't toggle the state otherwise if there are other controls in the 
            ' docked area then they will all be put in the floating window. Rather
            ' simply float the pane.
            ' 
            If TypeOf pane Is DockableControlPane AndAlso pane.ParentFloating Is Nothing Then
                ' Toggling only works for a pane with a saved floating parent. Without one, the
                ' pane alone is floated into a new area.
                toggleState = False
            End If

            ' toggle the state of the group. the result of this is that the toggled
            ' state of the children of the group must now match the original 
            ' state of the group
            If toggleState Then
                Me.TogglePanes(pane, True)
            End If

            ' JJD 1/3/06
            ' If the parameter toggleState is True we need to check if the
            ' group contains any children that still need to be floated 
            If Not toggleState OrElse oldPaneAsGroup IsNot Nothing AndAlso oldPaneAsGroup.HasControlPaneWithoutFloatingParent Then
                ' VB's AndAlso binds tighter than OrElse. This block runs when not toggling, or
                ' when the group still has control panes with no floating parent after the toggle.
                Dim area As DockAreaPane

                If oldPaneAsGroup IsNot Nothing Then
                    ' create a container that will now hold the panes
                    area = New DockAreaPane(DockedLocation.Floating)
                    area.InitializeFrom(pane, PropertyCategories.All)

                    ' SSP 12/3/04
                    ' Set AutomaticallyGenerated to true.
                    area.AutomaticallyGenerated = True

                    ' cycle through child panes backwards so we can always 
                    ' remove the child at 0
                    For i As Integer = oldPaneAsGroup.Panes.Count - 1 To 0 Step -1
                        Dim childPane As DockablePaneBase = oldPaneAsGroup.Panes(i)

                        ' move the child into the new area
                        Me.MovePanes(childPane, area, 0, False)
                    Next
                Else
                    ' AS 12/2/06
                    ' Handle a pane without a parent.
                    '
                    area = New DockAreaPane(DockedLocation.Floating)
                    ' A new area for a single pane copies its old parent's settings when there is
                    ' a parent.
                    area.AutomaticallyGenerated = True

                    If pane.Parent IsNot Nothing Then
                        area.InitializeFrom(pane.Parent, PropertyCategories.All)
                    End If

                    ' move the child into the new area
                    Me.MovePanes(pane, area, 0, False)
                End If

                ' Set the floating location and size. 
                area.FloatingLocation = bounds.Location
                ' bounds supplies both the screen position and the size of the new floating area.
                area.Size = bounds.Size

                ' now add the floating area 
                Me.DockAreas.Add(area)
            End If

            ' remove any areas without children 
            Me.RemoveUnreferencedDockAreas()
        End Sub

        ' AS 11/18/03
        Friend Sub DockPane(ByVal pane As DockablePaneBase, ByVal side As DockedSide, ByVal index As Integer, ByVal areaSize As Size)
            Dim area As DockAreaPane = Nothing
            Dim oldPaneAsGroup As DockableGroupPane = TryCast(pane, DockableGroupPane)
            Dim location As DockedLocation = DockAreaPane.DockedSideToDockedLocation(side)

            If oldPaneAsGroup IsNot Nothing Then
                area = New DockAreaPane(location)
                area.InitializeFrom(pane, PropertyCategories.All)

                ' SSP 12/3/04
                ' Set AutomaticallyGenerated to true.
                area.AutomaticallyGenerated = True

                ' cycle through child panes backwards so we can always remove
                ' the child at 0
                For i As Integer = oldPaneAsGroup.Panes.Count - 1 To 0 Step -1
                    Dim childPane As DockablePaneBase = oldPaneAsGroup.Panes(i)
                    Me.MovePanes(childPane, area, 0, False)
                Next
            Else
                ' AS 12/2/06
                ' Handle a pane without a parent.
                '
                area = New DockAreaPane(location)
                area.AutomaticallyGenerated = True

                If pane.Parent IsNot Nothing Then
                    area.InitializeFrom(pane.Parent, PropertyCategories.All)
                End If

                Me.MovePanes(pane, area, 0, False)
            End If

            ' set the size 
            area.Size = areaSize

            ' now add the docked area
            Me.DockAreas.Insert(area, index)

            ' Dock areas left empty by the moves are dropped.
            Me.RemoveUnreferencedDockAreas()
        End Sub

        ' AS 11/18/03
        Friend Function DockPane(ByVal pane As DockablePaneBase, ByVal toggleState As Boolean, ByVal side As DockedSide, ByVal areaSize As Size) As DockAreaPane
            ' SSP 5/11/05 BR03896
            ' Added code for unpinned pane.
            ' 
            ' if the pane is closed or unpinned, bail
            If pane.Closed OrElse pane.IsUnpinned Then Return Nothing

            ' AS 12/9/05
            pane.StoreCurrentIndexes()

            ' JJD 1/3/06
            ' If a group pane is being docked and none of the children
            ' are allowed to be docked we need to abort the process 
            Dim oldPaneAsGroup As DockableGroupPane = TryCast(pane, DockableGroupPane)
            ' A group with no qualifying child control pane cannot be docked.
            If oldPaneAsGroup IsNot Nothing AndAlso Not oldPaneAsGroup.HasChildControlPane(True) Then
                ' JJD 1/4/06 - Added localized string
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_47"))
            End If

            ' SSP 12/8/05 BR08133
            ' 
            If toggleState AndAlso _
                Not oldPaneAsGroup Is Nothing AndAlso _
                Not oldPaneAsGroup.HasControlPaneWithDockedParent Then
                ' SSP 1/13/06 BR09040
                ' 
                toggleState = False
            End If

            ' SSP BR06480 11/09/05
            ' If the pane being docked is a control pane and its parent is null then 
            ' don't toggle the state otherwise if there are other controls in the 
            ' floating area then they will all be put in the docked window. Rather
            ' simply dock the pane.
            ' 
            If TypeOf pane Is DockableControlPane AndAlso pane.ParentDocked Is Nothing Then
                toggleState = False
            End If

            ' toggle the state of the group. the result of this is that the toggled
            ' state of the children of the group must now match the original 
            ' state of the group
            If toggleState Then
                Me.TogglePanes(pane, False)
            End If

            Dim area As DockAreaPane = Nothing

            ' Same precedence as in FloatPane: this runs when not toggling, or when some group
            ' children still lack a docked parent after the toggle.
            If Not toggleState OrElse oldPaneAsGroup IsNot Nothing AndAlso oldPaneAsGroup.HasControlPaneWithoutDockedParent Then
                Dim location As DockedLocation = DockAreaPane.DockedSideToDockedLocation(side)

                If oldPaneAsGroup IsNot Nothing Then
                    ' create a container that will now hold the panes
                    area = New DockAreaPane(location)
                    area.InitializeFrom(pane, PropertyCategories.All)

                    ' SSP 12/3/04
                    ' Set AutomaticallyGenerated to true.
                    area.AutomaticallyGenerated = True

                    ' cycle through child panes backwards
                    For i As Integer = oldPaneAsGroup.Panes.Count - 1 To 0 Step -1
                        Dim childPane As DockablePaneBase = oldPaneAsGroup.Panes(i)
                        ' Each child is inserted at 0 while walking backwards, keeping the order.
                        Me.MovePanes(childPane, area, 0, False)
                    Next
                Else
                    ' AS 12/2/06
                    ' Handle a pane without a parent.
                    '
                    area = New DockAreaPane(location)
                    area.AutomaticallyGenerated = True

                    If pane.Parent IsNot Nothing Then
                        area.InitializeFrom(pane.Parent, PropertyCategories.All)
                    End If

                    Me.MovePanes(pane, area, 0, False)
                End If

                ' set the size 
                area.Size = areaSize

                ' This overload appends the new area; the side/index overload inserts it at index
                ' instead.
                Me.DockAreas.Add(area)
            End If

            Me.RemoveUnreferencedDockAreas()

            ' Returns Nothing when the pane is closed or unpinned, and also when toggling moved
            ' every child back into an existing docked parent.
            Return area
        End Function
    #End Region ' Internal Methods

    End Class

End Namespace
