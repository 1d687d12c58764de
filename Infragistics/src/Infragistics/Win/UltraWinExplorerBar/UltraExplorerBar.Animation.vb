' Runs the animated transitions of the explorer bar: sliding from one selected group to another in
' the listbar styles, and growing or shrinking a group's item area in the explorer bar style. It
' also filters the designer selection, saves state through a streamer, activates the first or last
' visible group or item, and builds context menus on first use. AnimateGroupSelection and
' AnimateGroupExpansion capture the control into bitmaps and apply the state change through the
' Perform...PreAnimationTasks methods. They then set the step counts with
' InitializeAnimationVariables and enable a Windows Forms timer whose ticks invalidate and update
' the control. PerformNextAnimationStep receives paint arguments and reads animationStepCurrent
' against animationStepsTotal to decide how much of each snapshot the AnimationStage objects show.
' AnimationCleanup releases the timer, the bitmaps and the stages.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinExplorerBar

    Partial Public Class UltraExplorerBar
        Inherits UltraControlBase

#Region "Private RemoveContainerControlsFromSelection Method"

        ''' <summary>
        ''' At design time, removes any container controls from the current selection. If nothing
        ''' is left, the control itself is selected.
        ''' </summary>
        Private Sub RemoveContainerControlsFromSelection()
            ' The selection is changed only in the designer; at run time the method leaves
            ' everything as it is.
            If Not Me.DesignMode Then
                Return
            End If

            ' Get the ISelectionService.
            Dim selSvc As ISelectionService = TryCast(Me.GetService(GetType(ISelectionService)), ISelectionService)
            If selSvc Is Nothing Then
                Return
            End If

            ' Get the collection of currently selected objects, return if null.
            Dim selected As System.Collections.ICollection = selSvc.GetSelectedComponents()
            If selected Is Nothing Then
                Return
            End If

            ' Return if the collection does not contain any container controls.
            Dim anyGroup As Boolean = False
            ' This scan only looks for at least one container control, so the designer selection
            ' is not replaced at all when nothing needs removing.
            For Each o As Object In selected
                Dim container As UltraExplorerBarContainerControl = TryCast(o, UltraExplorerBarContainerControl)
                If Not container Is Nothing Then
                    anyGroup = True
                    Exit For
                End If
            Next o
            If Not anyGroup Then
                Return
            End If

            ' Copy the collection of components into an ArrayList, removing container controls.
            Dim copy As New ArrayList(selected)
            Dim i As Integer
            For i = copy.Count - 1 To 0 Step -1
                If TypeOf copy(i) Is UltraExplorerBarContainerControl Then
                    copy.RemoveAt(i)
                End If
            Next i

            ' If every selected component was a container, the explorer bar itself becomes the
            ' selection, so this method never leaves the designer with an empty selection.
            If copy.Count = 0 Then
                copy.Add(Me)
            End If

            ' Set the component selection to the ArrayList copy of the original 
            ' selection components, excluding container controls.
            selSvc.SetSelectedComponents(copy, SelectionTypes.Replace)
        End Sub

#End Region ' RemoveContainerControlsFromSelection

#Region "Private SaveHelper Function"

        ''' <summary>
        ''' Serializes an UltraExplorerBarStreamer built from this control to the stream, in binary
        ''' form or in SOAP form. Both branches use a File streaming context and the Simple assembly
        ''' style, so deserializing does not demand an exact assembly version match. Any exception
        ''' from Serialize is rethrown as an ApplicationException with a localized message, and the
        ''' original is kept as the inner exception.
        ''' </summary>
        Private Sub SaveHelper(ByVal stream As System.IO.Stream, ByVal saveAsBinary As Boolean)
            Dim streamer As New UltraExplorerBarStreamer(Me)
            If saveAsBinary Then
                Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.File))
                formatter.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple
                Try
                    formatter.Serialize(stream, streamer)
                Catch e As Exception
                    Throw New System.ApplicationException(SR.GetString("LE_V2_Exception_43"), e)
                End Try
            Else
                ' The SOAP branch mirrors the binary one, with the same context, assembly style
                ' and exception wrapping.
                Dim formatter As New System.Runtime.Serialization.Formatters.Soap.SoapFormatter(Nothing, New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.File))
                formatter.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple
                Try
                    formatter.Serialize(stream, streamer)
                Catch e As Exception
                    Throw New System.ApplicationException(SR.GetString("LE_V2_Exception_43"), e)
                End Try
            End If
        End Sub

#End Region ' SaveHelper Function

#Region "Private VerifySelectableControlStyleSetting Method"

        ''' <summary>
        ''' Keeps the Selectable control style equal to AcceptsFocusResolved, so the control can
        ''' receive focus only while that resolved setting is true; call it again whenever that
        ''' setting may have changed.
        ''' </summary>
        Private Sub VerifySelectableControlStyleSetting()
            Me.SetStyle(ControlStyles.Selectable, Me.AcceptsFocusResolved)
        End Sub 'VerifySelectableControlStyleSetting

#End Region ' VerifySelectableControlStyleSetting

#Region "Private Activate Methods"

        ''' <summary>
        ''' Nothing happens when no group or item is visible. A group is activated only when it is
        ''' enabled; activating it clears ActiveItem and unchecks any checked item, so no item stays
        ''' checked. An item is activated only when its resolved settings are enabled, and it is
        ''' checked only for the Standard or StateButton styles, so other item styles become active
        ''' without being checked.
        ''' </summary>
        Private Sub ActivateAndCheckFirstCurrentlyVisibleGroupOrItem()
            Dim anObject As Object = Me.FirstCurrentlyVisibleGroupOrItem
            If anObject Is Nothing Then
                Return
            End If

            Dim group As UltraExplorerBarGroup
            Dim item As UltraExplorerBarItem

            ' The TypeOf test guarantees that the group TryCast succeeds. Every other object falls
            ' to the item branch, where TryCast returns Nothing for non-items and they are
            ' ignored.
            If TypeOf anObject Is UltraExplorerBarGroup Then
                group = TryCast(anObject, UltraExplorerBarGroup)

                If Not group Is Nothing AndAlso group.EnabledResolved Then
                    Me.ActiveGroup = group
                    Me.ActiveItem = Nothing

                    If Not Me.CheckedItem Is Nothing Then
                        Me.CheckedItem.Checked = False
                    End If
                End If
            Else
                item = TryCast(anObject, UltraExplorerBarItem)
                If Not item Is Nothing AndAlso item.SettingsResolved.Enabled Then
                    Me.ActiveItem = item
                    If Me.ActiveItem.Settings.Style = ItemStyle.Standard OrElse Me.ActiveItem.Settings.Style = ItemStyle.StateButton Then
                        Me.ActiveItem.Checked = True
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Mirrors the first-item method for the last visible group or item, with the same enabled
        ''' checks, the same clearing of the checked item and the same style rule for checking.
        ''' </summary>
        Private Sub ActivateAndCheckLastCurrentlyVisibleGroupOrItem()
            Dim anObject As Object = Me.LastCurrentlyVisibleGroupOrItem
            If anObject Is Nothing Then
                Return
            End If

            Dim group As UltraExplorerBarGroup
            Dim item As UltraExplorerBarItem

            If TypeOf anObject Is UltraExplorerBarGroup Then
                group = TryCast(anObject, UltraExplorerBarGroup)

                If Not group Is Nothing AndAlso group.EnabledResolved Then
                    Me.ActiveGroup = group
                    Me.ActiveItem = Nothing

                    If Not Me.CheckedItem Is Nothing Then
                        Me.CheckedItem.Checked = False
                    End If
                End If
            Else
                item = TryCast(anObject, UltraExplorerBarItem)
                If Not item Is Nothing AndAlso item.SettingsResolved.Enabled Then
                    Me.ActiveItem = TryCast(anObject, UltraExplorerBarItem)
                    If Not Me.ActiveItem Is Nothing Then
                        If Me.ActiveItem.Settings.Style = ItemStyle.Standard OrElse Me.ActiveItem.Settings.Style = ItemStyle.StateButton Then
                            Me.ActiveItem.Checked = True
                        End If
                    End If
                End If
            End If
        End Sub

#End Region ' End Private Activate Methods

#Region "Internal Animate Group Selection/Expansion Method"

        ''' <summary>
        ''' Height of the animated group at the current step. heightPerStep is at least 1 so small
        ''' rectangles still grow, the result is capped at the full height, and the last step always
        ''' gives the full height. For a collapse the value runs in reverse. With a height of 100
        ''' and 16 steps, heightPerStep is 6, so step 5 gives 30 (collapse 70). With a height of 10,
        ''' 10\16=0 is raised to 1, and step 12 gives Min(12,10)=10.
        ''' </summary>
        Friend ReadOnly Property AnimatedExplorerBarStyleGroupHeight() As Integer
            Get
                Dim currentHeight As Integer = 0
                If animationStepCurrent = animationStepsTotal Then
                    currentHeight = animationRect.Height
                Else
                    Dim heightPerStep As Integer = System.Math.Max(animationRect.Height \ animationStepsTotal, 1)
                    currentHeight = System.Math.Min(animationStepCurrent * heightPerStep, animationRect.Height)
                End If

                If Me.AnimationType = AnimationTypes.ExplorerBarCollapse Then
                    ' Return the height in the reverse direction
                    Return (animationRect.Height - currentHeight)
                End If

                Return currentHeight
            End Get
        End Property

        ''' <summary>
        ''' Changes the selected group in the listbar styles and does nothing in explorer bar style
        ''' or without a UI element. When animation is off, when there is no control element, or in
        ''' the Outlook navigation pane style, the selection changes at once through the pre and
        ''' post tasks run back to back. Otherwise the method captures the snapshots and starts the
        ''' timer without running the post tasks here.
        ''' </summary>
        Friend Sub AnimateGroupSelection(ByVal newSelectedGroup As UltraExplorerBarGroup)
            If Me.IsExplorerBarStyle Then
                Return
            End If

            If Me.UIElement Is Nothing Then Return

            If Not Me.AnimationEnabled Then
                Me.PerformListbarPreAnimationTasks(newSelectedGroup)
                Me.PerformListbarPostAnimationTasks()
                Return
            End If

            If Me.ControlUIElement Is Nothing Then
                Me.PerformListbarPreAnimationTasks(newSelectedGroup)
                Me.PerformListbarPostAnimationTasks()
                Return
            End If

            ' The navigation pane style applies the new selection without sliding, so the control
            ' element is invalidated to repaint with it.
            If Me.IsOutlookNavigationPaneStyle Then
                Me.PerformListbarPreAnimationTasks(newSelectedGroup)

                Me.ControlUIElement.Invalidate(True)

                Me.PerformListbarPostAnimationTasks()
                Return
            End If

            DrawUtility.BeginGraphicsCaching()

            Try

                ' animationPending is true only while the snapshots and stages are being prepared.
                ' The Finally clears it even if a step throws, and IsAnimationPending reports
                ' exactly this window.
                Me.animationPending = True

                ' The direction depends on visible order. If the selected group has VisibleIndex
                ' 1, choosing index 3 slides up, while choosing index 0 (or an equal index) slides
                ' down.
                If newSelectedGroup.VisibleIndex > Me.SelectedGroup.VisibleIndex Then
                    Me._animationType = AnimationTypes.ListbarSlideUp
                Else
                    Me._animationType = AnimationTypes.ListbarSlideDown
                End If

                Me._animationGroup = newSelectedGroup

                ' Create an image of the before state
                Me.animationImageBefore = New Bitmap(Me.Size.Width, Me.Size.Height)
                Dim g As Graphics = Graphics.FromImage(Me.animationImageBefore)
                Me.GetControlAsBitmap(g)
                g.Dispose()

                ' Determine and set the rect of the animation
                Me.SetAnimationRect(newSelectedGroup)

                ' Perform pre-animation tasks such as updating the selected group.
                Me.PerformListbarPreAnimationTasks(newSelectedGroup)

                ' Create an image of the after state
                Me.animationImageAfter = New Bitmap(Me.Size.Width, Me.Size.Height)
                g = Graphics.FromImage(Me.animationImageAfter)
                Me.GetControlAsBitmap(g)

                g.Dispose()

                ' The new group's container control is hidden so the slide is drawn from the
                ' bitmaps only.
                newSelectedGroup.SetContainerControlVisibleStatus(False)

                ' Initialize animation values
                Me.InitializeAnimationVariables()

                ' For a slide down the after image becomes the full-area stage and the before
                ' image becomes the moving strip; a slide up uses the opposite pairing.
                ' PerformNextAnimationStep relies on this pairing: AnimationStageBefore always
                ' covers the whole display rectangle, and AnimationStageAfter covers the part that
                ' changes with each step.
                If Me._animationType = AnimationTypes.ListbarSlideDown Then
                    Me._animationStageBefore = New AnimationStage(Me.animationImageAfter)
                    Me._animationStageAfter = New AnimationStage(Me.animationImageBefore)
                ElseIf Me._animationType = AnimationTypes.ListbarSlideUp Then
                    Me._animationStageBefore = New AnimationStage(Me.animationImageBefore)
                    Me._animationStageAfter = New AnimationStage(Me.animationImageAfter)
                End If

            Finally
                Me.animationPending = False
            End Try

            '  Start the animation by enabling the timer
            Me.AnimationTimer.Interval = Me.animationIntervalInitial
            Me.AnimationTimer.Enabled = True
        End Sub

        ''' <summary>
        ''' Toggles a group's expanded state in explorer bar style only. The toggle is applied
        ''' directly, without animation, when animation is off, when the group has no items and is
        ''' not a container, when an expanded non-container group has no visible items, or when more
        ''' than one column is shown. If an animation is already running, the group is pushed onto
        ''' animationQueuedExpandCollapseRequests and nothing else is done here.
        ''' </summary>
        Friend Sub AnimateGroupExpansion(ByVal group As UltraExplorerBarGroup)
            If Not Me.IsExplorerBarStyle Then
                Return
            End If

            If Me.UIElement Is Nothing Then Return

            If Not Me.AnimationEnabled OrElse _
                (group.Items.Count = 0 AndAlso Not group.IsControlContainer) OrElse _
                (group.Expanded AndAlso group.VisibleItems.Count = 0 AndAlso Not group.IsControlContainer) OrElse _
                Me.ColumnCountResolved > 1 _
                Then
                Me.PerformExplorerBarPreAnimationTasks(group)
                Me.PerformExplorerBarPostAnimationTasks(group)
                Return
            End If

            If Me.ControlUIElement Is Nothing Then
                Me.PerformExplorerBarPreAnimationTasks(group)
                Me.PerformExplorerBarPostAnimationTasks(group)
                Return
            End If

            If Me.IsAnimationActive Then
                Me.animationQueuedExpandCollapseRequests.Push(group)
                Return
            End If

            DrawUtility.BeginGraphicsCaching()

            Try

                Me.animationPending = True

                ' The type is chosen from the state before the toggle, so a currently expanded
                ' group collapses.
                If group.Expanded Then
                    Me._animationType = AnimationTypes.ExplorerBarCollapse
                Else
                    Me._animationType = AnimationTypes.ExplorerBarExpand
                End If

                Me._animationGroup = group

                ' NeedScrollBar is read before the pre tasks flip the expanded state, so it
                ' reflects the layout before the toggle.
                Dim needScrollBar As Boolean = Me.NeedScrollBar

                ' A collapse measures and snapshots the item area while the group is still
                ' expanded, because after the pre tasks that area no longer exists. An expand does
                ' the same only after the toggle and the element refresh below, once the area has
                ' been laid out.
                If Me._animationType = AnimationTypes.ExplorerBarCollapse Then
                    Me.SetAnimationRect(group)
                    Me.SetAnimationImage(group)
                End If

                ' Make sure to perform pre-animation tasks such as setting the expanded
                ' state of the group before determining whether the items fit
                ' or not
                '
                Me.PerformExplorerBarPreAnimationTasks(group)

                ' The previous Scrollbars value is kept in animationScrollbarsValueOriginal, and
                ' animationScrollbarsValueChanged marks that it has been overridden. _scrollbars
                ' is then forced to AlwaysShow or AlwaysHide according to the need recorded before
                ' the toggle.
                Me.animationScrollbarsValueChanged = True
                Me.animationScrollbarsValueOriginal = Me._scrollbars

                ' Since we now have a group that is potentially outside of the visible area of the control
                ' we need to set the scrollbars to always show at least at the start of the animation
                ' so that we can scroll
                '
                Me._scrollbars = If(needScrollBar, Infragistics.Win.UltraWinScrollBar.ScrollbarStyle.AlwaysShow, Infragistics.Win.UltraWinScrollBar.ScrollbarStyle.AlwaysHide)

                ' Marking group positions dirty and verifying child elements rebuilds the element
                ' tree with the new expanded state, which SetAnimationRect and SetAnimationImage
                ' need for an expand.
                Me.VisibleGroupsManager.GroupPositionsDirty = True

                ' This is required for the next set of steps. 
                ' 
                Me.ControlUIElement.VerifyChildElements()

                ' Set the rect of the animation
                '
                If Me._animationType = AnimationTypes.ExplorerBarExpand Then
                    Me.SetAnimationRect(group)
                    Me.SetAnimationImage(group)
                End If

                ' While the timer resizes a container group's control on each tick, the group is
                ' told to ignore those resizes.
                If group.IsControlContainer Then
                    group.IgnoreContainerControlResize = True
                End If

                ' Initialize animation values
                Me.InitializeAnimationVariables()

                'Adjust the positions of all the groups following the soon to be animated group 
                If Me._animationType = AnimationTypes.ExplorerBarCollapse Then

                    For i As Integer = group.Index + 1 To Me.Groups.Count - 1
                        If Not Me.Groups(i).UIElement Is Nothing Then
                            Me.Groups(i).UIElement.Offset(0, Me.animationRect.Height, True)
                        End If
                    Next i
                    ' Set the animationLastGroupHeight accordingly.
                    Me.animationLastGroupHeight = Me.animationRect.Height
                Else
                    For i As Integer = group.Index + 1 To Me.Groups.Count - 1
                        If Not Me.Groups(i).UIElement Is Nothing Then
                            Me.Groups(i).UIElement.Offset(0, -Me.animationRect.Height, True)
                        End If
                    Next i
                    ' When expanding, the last group height should set 0.
                    Me.animationLastGroupHeight = 0
                End If
            Finally
                Me.animationPending = False
            End Try


            ' Start the animation by enabling the timer
            '
            Me.AnimationTimer.Interval = Me.animationIntervalInitial
            Me.AnimationTimer.Enabled = True
        End Sub

        ''' <summary>
        ''' Detaches the Tick handler before disposing the timer so no further tick reaches
        ''' AnimationTimerTick, then disposes all three bitmaps and drops both stages. Every field
        ''' is set to Nothing, so a repeated call does no harm, and the next AnimationTimer access
        ''' builds a new timer.
        ''' </summary>
        Private Sub AnimationCleanup()
            If Not Me._animationTimer Is Nothing Then
                Me._animationTimer.Enabled = False
                RemoveHandler Me._animationTimer.Tick, AddressOf Me.AnimationTimerTick
                Me._animationTimer.Dispose()
                Me._animationTimer = Nothing
            End If

            If Not Me.animationImageBefore Is Nothing Then
                Me.animationImageBefore.Dispose()
                Me.animationImageBefore = Nothing
            End If

            If Not Me.animationImageAfter Is Nothing Then
                Me.animationImageAfter.Dispose()
                Me.animationImageAfter = Nothing
            End If

            If Not Me.animationImage Is Nothing Then
                Me.animationImage.Dispose()
                Me.animationImage = Nothing
            End If

            Me._animationStageBefore = Nothing
            Me._animationStageAfter = Nothing
        End Sub

        Friend ReadOnly Property AnimationGroup() As UltraExplorerBarGroup
            Get
                Return Me._animationGroup
            End Get
        End Property

        ''' <summary>
        ''' Creates the timer disabled and attaches the Tick handler only once, when the timer is
        ''' first created. IsAnimationActive reads the backing field instead, so checking for
        ''' activity never creates a timer.
        ''' </summary>
        Private ReadOnly Property AnimationTimer() As System.Windows.Forms.Timer
            Get
                If Me._animationTimer Is Nothing Then
                    Me._animationTimer = Infragistics.Win.Utilities.CreateTimer()

                    Me._animationTimer.Enabled = False

                    AddHandler Me._animationTimer.Tick, AddressOf Me.AnimationTimerTick
                End If

                Return Me._animationTimer
            End Get
        End Property

        ''' <summary>
        ''' Ticks that arrive after the timer was disabled are ignored. A container group shows a
        ''' real control rather than a bitmap, so on each tick the control is placed at the
        ''' animation rect, offset by the left and top outer and inner item area margins. It is also
        ''' resized to the current animated height minus the four vertical margins; an animated
        ''' height of 60 with top margins 2+3 and bottom margins 2+3 gives 50. Update forces the
        ''' repaint at once instead of waiting for the message queue.
        ''' </summary>
        Private Sub AnimationTimerTick(ByVal source As Object, ByVal e As System.EventArgs)
            If Not Me.AnimationTimer.Enabled Then
                Return
            End If

            ' Marks that the repaint that follows comes from an animation tick.
            Me.isAnimationTickPaint = True
            If Not Me._animationGroup Is Nothing AndAlso Me._animationGroup.IsControlContainer AndAlso Not Me._animationGroup.Container Is Nothing Then
                If Me._animationGroup.Container.Location <> Me.animationRect.Location Then
                    Me.Invalidate()
                    Me._animationGroup.Container.Location = New Point(Me.animationRect.Location.X + Me._animationGroup.SettingsResolved.ItemAreaOuterMargins.Left + Me._animationGroup.SettingsResolved.ItemAreaInnerMargins.Left, Me.animationRect.Location.Y + Me._animationGroup.SettingsResolved.ItemAreaOuterMargins.Top + Me._animationGroup.SettingsResolved.ItemAreaInnerMargins.Top)
                End If

                ' Call Invalidate to fix the issue when the group that is being expanded is displayed
                ' before the splitter, then invalidating clears the portion of the UltraExplorerBar
                ' that's to the right of the expanded group.
                '
                Me.Invalidate()

                Me._animationGroup.Container.Size = New Size(Me._animationGroup.Container.Size.Width, Me.AnimatedExplorerBarStyleGroupHeight - (Me._animationGroup.SettingsResolved.ItemAreaOuterMargins.Top + Me._animationGroup.SettingsResolved.ItemAreaInnerMargins.Top + Me._animationGroup.SettingsResolved.ItemAreaOuterMargins.Bottom + Me._animationGroup.SettingsResolved.ItemAreaInnerMargins.Bottom))
                Me.Update()
            Else
                ' Invalidate the control
                '
                Me.Invalidate()
                Me.Update()
            End If
        End Sub

        Friend ReadOnly Property AnimationType() As AnimationTypes
            Get
                Return Me._animationType
            End Get
        End Property

        ''' <summary>
        ''' Passing Size.Empty tells the overload below to draw the control element at the control's
        ''' own size.
        ''' </summary>
        Friend Sub GetControlAsBitmap(ByVal g As Graphics)
            Me.GetControlAsBitmap(g, Size.Empty)
        End Sub

        ''' <summary>
        ''' Draws the control element into g, using either the control's size or the given size as
        ''' both bounds and drawing size. Each direct child that is an UltraControlBase is then
        ''' rendered through its main element into a temporary bitmap of its own size, with alpha
        ''' blending disabled, and copied unscaled at the child's location. Children of other
        ''' control types do not appear in the snapshot.
        ''' </summary>
        Friend Sub GetControlAsBitmap(ByVal g As Graphics, ByVal controlElementSize As Size)
            ' Draw the control element first
            '
            If controlElementSize = Size.Empty Then
                Me.ControlUIElement.Draw(g, New Rectangle(New Point(0, 0), Me.Size), False, Me.AlphaBlendMode)
            Else
                Me.ControlUIElement.Draw(g, New Rectangle(New Point(0, 0), controlElementSize), False, Me.AlphaBlendMode, controlElementSize)
            End If

            ' Draw the contained Ultra controls as well
            '
            Dim controlImage As Bitmap
            Dim bitmapGraphics As Graphics
            For Each childControl As Control In Me.Controls
                If TypeOf childControl Is UltraControlBase Then
                    controlImage = New Bitmap(childControl.Size.Width, childControl.Size.Height)
                    bitmapGraphics = Graphics.FromImage(controlImage)

                    CType(childControl, IUltraControlElement).MainUIElement.Draw(bitmapGraphics, New Rectangle(0, 0, childControl.Size.Width, childControl.Size.Height), False, Infragistics.Win.AlphaBlendMode.Disabled)
                    g.DrawImageUnscaled(controlImage, childControl.Location.X, childControl.Location.Y, childControl.Size.Width, childControl.Size.Height)

                    controlImage.Dispose()
                    bitmapGraphics.Dispose()
                End If
            Next childControl
        End Sub

        ''' <summary>
        ''' Restarts at step 1 and sets the timer intervals and step counts from AnimationSpeed,
        ''' with animationStepsInitial and animationIntervalFinal set alongside. A speed other than
        ''' the three handled cases leaves the earlier values in place.
        ''' </summary>
        Private Sub InitializeAnimationVariables()

            ' Initialize the values to be used in the animation
            '
            Me.animationStepCurrent = 1                ' We will start the animation with the first step
            ' The explorer bar branch reads _animationGroup, so that field must be set before this
            ' call, as both animate methods do. Fewer steps are used for small content: a
            ' container under 15 pixels high or a group with one row of items. For example, Slow
            ' speed with three item rows gives 9 initial steps and 16 total steps, at intervals of
            ' 15 and then 5 milliseconds.
            If Me.IsExplorerBarStyle Then
                Select Case Me.AnimationSpeed
                    Case Infragistics.Win.UltraWinExplorerBar.AnimationSpeed.Slow
                        Me.animationIntervalInitial = 15
                        Me.animationIntervalFinal = 5

                        ' Set other initial values based on the size of the image to be animated
                        '
                        If (Me._animationGroup.IsControlContainer AndAlso Me._animationGroup.SettingsResolved.ContainerHeight < 15) OrElse (Not Me._animationGroup.IsControlContainer AndAlso Me._animationGroup.VisibleItemsManager.RowHeights.Count = 1) Then

                            Me.animationStepsInitial = 5
                            Me.animationStepsTotal = 6

                        ElseIf (Me._animationGroup.IsControlContainer AndAlso Me._animationGroup.SettingsResolved.ContainerHeight < 30) OrElse (Not Me._animationGroup.IsControlContainer AndAlso Me._animationGroup.VisibleItemsManager.RowHeights.Count = 2) Then

                            Me.animationStepsInitial = 7
                            Me.animationStepsTotal = 11

                        ElseIf Me._animationGroup.IsControlContainer Then

                            Me.animationStepsInitial = 5
                            Me.animationStepsTotal = 10

                        Else
                            '  more than 2 rows
                            Me.animationStepsInitial = 9
                            Me.animationStepsTotal = 16
                        End If

                    Case Infragistics.Win.UltraWinExplorerBar.AnimationSpeed.Medium
                        Me.animationIntervalInitial = 15
                        Me.animationIntervalFinal = 5

                        ' Set other initial values based on the size of the image to be animated
                        '
                        If (Me._animationGroup.IsControlContainer AndAlso Me._animationGroup.SettingsResolved.ContainerHeight < 15) OrElse (Not Me._animationGroup.IsControlContainer AndAlso Me._animationGroup.VisibleItemsManager.RowHeights.Count = 1) Then

                            Me.animationStepsInitial = 3
                            Me.animationStepsTotal = 5

                        ElseIf (Me._animationGroup.IsControlContainer AndAlso Me._animationGroup.SettingsResolved.ContainerHeight < 15) OrElse (Not Me._animationGroup.IsControlContainer AndAlso Me._animationGroup.VisibleItemsManager.RowHeights.Count = 2) Then

                            Me.animationStepsInitial = 4
                            Me.animationStepsTotal = 8

                        ElseIf Me._animationGroup.IsControlContainer Then

                            Me.animationStepsInitial = 4
                            Me.animationStepsTotal = 8

                        Else
                            '  more than 2 rows
                            Me.animationStepsInitial = 5
                            Me.animationStepsTotal = 12
                        End If

                    Case Infragistics.Win.UltraWinExplorerBar.AnimationSpeed.Fast

                        Me.animationIntervalInitial = 15
                        Me.animationIntervalFinal = 5

                        ' Set other initial values based on the size of the image to be animated
                        '
                        If (Me._animationGroup.IsControlContainer AndAlso Me._animationGroup.SettingsResolved.ContainerHeight < 15) OrElse (Not Me._animationGroup.IsControlContainer AndAlso Me._animationGroup.VisibleItemsManager.RowHeights.Count = 1) Then

                            Me.animationStepsInitial = 1
                            Me.animationStepsTotal = 2

                        ElseIf (Me._animationGroup.IsControlContainer AndAlso Me._animationGroup.SettingsResolved.ContainerHeight < 15) OrElse (Not Me._animationGroup.IsControlContainer AndAlso Me._animationGroup.VisibleItemsManager.RowHeights.Count = 2) Then

                            Me.animationStepsInitial = 2
                            Me.animationStepsTotal = 4

                        ElseIf Me._animationGroup.IsControlContainer Then

                            Me.animationStepsInitial = 1
                            Me.animationStepsTotal = 4

                        Else
                            '  more than 2 rows
                            Me.animationStepsInitial = 3
                            Me.animationStepsTotal = 8
                        End If

                End Select
            Else
                ' The listbar slide uses longer intervals (40 and then 10 milliseconds) and more
                ' steps, from 25 total at Slow down to 10 total at Fast.
                Select Case Me.AnimationSpeed
                    Case Infragistics.Win.UltraWinExplorerBar.AnimationSpeed.Slow
                        Me.animationIntervalInitial = 40
                        Me.animationIntervalFinal = 10
                        Me.animationStepsInitial = 10
                        Me.animationStepsTotal = 25

                    Case Infragistics.Win.UltraWinExplorerBar.AnimationSpeed.Medium
                        Me.animationIntervalInitial = 40
                        Me.animationIntervalFinal = 10
                        Me.animationStepsInitial = 6
                        Me.animationStepsTotal = 16

                    Case Infragistics.Win.UltraWinExplorerBar.AnimationSpeed.Fast
                        Me.animationIntervalInitial = 40
                        Me.animationIntervalFinal = 10
                        Me.animationStepsInitial = 4
                        Me.animationStepsTotal = 10

                End Select
            End If
        End Sub

        ''' <summary>
        ''' True only when an animation type is set and the timer exists and is enabled. Reading the
        ''' backing field avoids creating a timer, and AnimateGroupExpansion relies on this value to
        ''' decide whether to queue a request.
        ''' </summary>
        Friend ReadOnly Property IsAnimationActive() As Boolean
            Get
                Dim _Boolean As Boolean = True

                Return Me._animationType <> AnimationTypes.None AndAlso _
                       Not Me._animationTimer Is Nothing AndAlso _
                       Me._animationTimer.Enabled = _Boolean
            End Get
        End Property

        Friend ReadOnly Property IsAnimationPending() As Boolean
            Get
                Return Me.animationPending
            End Get
        End Property

        ''' <summary>
        ''' Announces the Expanded change, refreshes the visible groups and fires GroupExpanded or
        ''' GroupCollapsed according to the state after the toggle. The child elements are dirtied
        ''' again only when NeedScrollBar now differs from the hadScrollbarBeforeAnimation value
        ''' saved by the pre tasks, so those pre tasks must run first.
        ''' </summary>
        Private Sub PerformExplorerBarPostAnimationTasks(ByVal group As UltraExplorerBarGroup)
            group.InternalNotifyPropChange(PropertyIds.Expanded)
            Me.VisibleGroupsManager.VisibleGroupsDirty = True
            Me.VisibleGroupsManager.VerifyVisibleGroups()

            ' Fire the group expanded events
            '
            If group.Expanded Then
                Me.FireEvent(UltraExplorerBarEventIds.GroupExpanded, New GroupEventArgs(group))
            Else
                Me.FireEvent(UltraExplorerBarEventIds.GroupCollapsed, New GroupEventArgs(group))
            End If

            ' Reposition the child elements only if the need for scroll bar has changed. 
            '
            If (Me.NeedScrollBar AndAlso Me.hadScrollbarBeforeAnimation = DefaultableBoolean.[False]) OrElse (Not Me.NeedScrollBar AndAlso Me.hadScrollbarBeforeAnimation = DefaultableBoolean.[True]) Then
                If Not Me.UIElement Is Nothing Then
                    Me.VisibleGroupsManager.VisibleGroupsDirty = True
                    Me.VisibleGroupsManager.VerifyVisibleGroups()

                    Me.UIElement.DirtyChildElements(False)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Records whether a scroll bar was needed before the toggle, flips Expanded through
        ''' InternalSetExpanded, and marks the group's items and the control's child elements dirty.
        ''' </summary>
        Private Sub PerformExplorerBarPreAnimationTasks(ByVal group As UltraExplorerBarGroup)
            ' Save the state of the scroll bars before the animation tasks are performed. 
            '
            Me.hadScrollbarBeforeAnimation = If(Me.NeedScrollBar, DefaultableBoolean.[True], DefaultableBoolean.[False])

            group.InternalSetExpanded(Not group.Expanded)
            group.VisibleItemsManager.VisibleItemsDirty = True

            ' Always dirty the scroll bar metrics since the vertical offset/position
            ' might change because of the change in size of the group.
            '
            Me.ResetScrollbarMetrics()


            Me.ControlUIElement.DirtyChildElements()
        End Sub

        ''' <summary>
        ''' Notifies the SelectedGroup change on the now selected group and fires
        ''' SelectedGroupChanged. AnimateGroupSelection runs this immediately only on its
        ''' non-sliding paths.
        ''' </summary>
        Private Sub PerformListbarPostAnimationTasks()
            Me.SelectedGroup.InternalNotifyPropChange(PropertyIds.SelectedGroup)
            Me.FireEvent(UltraExplorerBarEventIds.SelectedGroupChanged, New GroupEventArgs(Me.SelectedGroup))
        End Sub

        ''' <summary>
        ''' Writes the _selectedGroup field directly, so no property change notification or event is
        ''' raised here; those come from the post tasks.
        ''' </summary>
        Private Sub PerformListbarPreAnimationTasks(ByVal newSelectedGroup As UltraExplorerBarGroup)

            ' Set the selected group
            Me._selectedGroup = newSelectedGroup
            newSelectedGroup.VisibleItemsManager.VisibleItemsDirty = True

            If Not Me._selectedGroup Is Nothing Then
                Me._selectedGroup.VisibleItemsManager.VisibleItemsDirty = True
            End If

            Me.VisibleGroupsManager.VisibleGroupsDirty = True

            ' Redraw the control to ensure that the visible 
            ' groups and items are properly displayed since
            ' this data will have changed
            Me.ControlUIElement.DirtyChildElements()
        End Sub

        ''' <summary>
        ''' Prepares the stages for the current step and then draws the control element into the
        ''' paint graphics, disabling its own double buffering when the control style already
        ''' provides it. Each case returns early when the image it needs is missing, and
        ''' AnimationTypes.None draws nothing.
        ''' </summary>
        Private Sub PerformNextAnimationStep(ByVal pe As System.Windows.Forms.PaintEventArgs)
            Select Case Me._animationType
                Case AnimationTypes.ListbarSlideDown
                    If Me.animationImageAfter Is Nothing Then
                        Return
                    End If

                    ' With a height of 200 and 16 steps, heightPerStep is 12, so step 5 gives 60
                    ' and the last step gives exactly 200, which also absorbs the integer division
                    ' remainder.
                    Dim currentStepHeight As Integer = 0
                    If Me.animationStepCurrent = Me.animationStepsTotal Then
                        currentStepHeight = Me.animationRect.Height
                    Else
                        ' Set the current step height
                        Dim heightPerStep As Integer = Me.animationRect.Height \ Me.animationStepsTotal
                        currentStepHeight = Me.animationStepCurrent * heightPerStep
                    End If

                    Dim bottomDestinationRect As Rectangle = New Rectangle(Me.animationRect.Location, New Size(Me.animationRect.Width, currentStepHeight))
                    Dim bottomOriginalRect As Rectangle = New Rectangle(Me.animationRect.Location, New Size(Me.animationRect.Width, currentStepHeight))

                    ' Next, fill in the bottom drawn image area
                    ' i.e., the what used to be visible
                    '
                    Me.AnimationStageBefore.Initialize(255, Me.DisplayRectangle, Me.DisplayRectangle)

                    ' First set the visible area of the re-drawn bottom image to be displayed
                    '
                    bottomDestinationRect = New Rectangle(Me.animationRect.Location, New Size(Me.animationRect.Width, Me.animationRect.Height - currentStepHeight))
                    bottomOriginalRect = New Rectangle(New Point(Me.animationRect.Left, Me.animationRect.Top + currentStepHeight), New Size(Me.animationRect.Width, Me.animationRect.Height - currentStepHeight))

                    Me.AnimationStageAfter.Initialize(255, bottomDestinationRect, bottomOriginalRect)

                    ' Draw the image
                    '
                    Me.ControlUIElement.Draw(pe.Graphics, pe.ClipRectangle, Not Me.GetStyle(ControlStyles.DoubleBuffer), Me.AlphaBlendMode)

                Case AnimationTypes.ListbarSlideUp
                    If Me.animationImageAfter Is Nothing Then
                        Return
                    End If

                    ' The height begins at animationSlideUpOffset and adds an equal share of what
                    ' remains. With a height of 200, an offset of 8 and 16 steps, heightPerStep is
                    ' 192\16=12, so step 5 gives 8+60=68.
                    Dim currentStepHeight As Integer = 0
                    If Me.animationStepCurrent = Me.animationStepsTotal Then
                        currentStepHeight = Me.animationRect.Height
                    Else
                        currentStepHeight += Me.animationSlideUpOffset
                        ' Set the current step height
                        Dim heightPerStep As Integer = (Me.animationRect.Height - Me.animationSlideUpOffset) \ Me.animationStepsTotal
                        currentStepHeight += Me.animationStepCurrent * heightPerStep
                    End If

                    ' First fill in the top display image area i.e., the what used to be not visible
                    '
                    Me.AnimationStageBefore.Initialize(255, Me.DisplayRectangle, Me.DisplayRectangle)

                    ' Then set the visible area of the drawn top image to be displayed
                    '
                    Dim topDestinationRect As Rectangle = New Rectangle(Me.animationRect.Location, New Size(Me.animationRect.Width, currentStepHeight))
                    Dim topOriginalRect As Rectangle = New Rectangle(Me.animationRect.Left, Me.animationRect.Bottom - currentStepHeight, Me.animationRect.Width, currentStepHeight)

                    Me.AnimationStageAfter.Initialize(255, topDestinationRect, topOriginalRect)

                    ' Draw the image
                    '
                    Me.ControlUIElement.Draw(pe.Graphics, pe.ClipRectangle, Not Me.GetStyle(ControlStyles.DoubleBuffer), Me.AlphaBlendMode)

                ' A set animationIgnoreNextPaint flag skips exactly one paint and is then cleared.
                ' The strip used is the lowest groupHeight rows of the item area snapshot, paired
                ' with a target of the same height at the top of the animation rect.
                Case AnimationTypes.ExplorerBarCollapse
                    If Me.animationIgnoreNextPaint Then
                        Me.animationIgnoreNextPaint = False
                        Return
                    End If
                    If Me.animationImage Is Nothing Then
                        Return
                    End If

                    Dim groupHeight As Integer = Me.AnimatedExplorerBarStyleGroupHeight
                    Dim animationImageRect As New Rectangle(New Point(0, Me.animationRect.Height - groupHeight), New Size(Me.animationRect.Width, groupHeight))
                    Dim targetRect As New Rectangle(Me.animationRect.Location, New Size(Me.animationRect.Width, groupHeight))

                    ' Move the subsequent groups as well
                    Dim offset As Integer = Me.animationLastGroupHeight - groupHeight
                    Me.animationLastGroupHeight = groupHeight

                    Dim i As Integer = Me.AnimationGroup.Index + 1
                    While i < Me.Groups.Count
                        If Not Me.Groups(i).UIElement Is Nothing Then
                            Me.Groups(i).UIElement.Offset(0, -offset, True)

                            ' Move the container control.
                            '
                            If Me.Groups(i).IsControlContainer AndAlso Not Me.Groups(i).Container Is Nothing AndAlso Me.Groups(i).Expanded Then
                                Dim loc As Point = Me.Groups(i).Container.Location
                                Me.Groups(i).Container.Location = New Point(loc.X, loc.Y - offset)
                            End If
                        End If

                        i += 1
                    End While

                    ' The collapse fades out as it goes. With 16 steps, 255\16=15, so step 1 gives
                    ' 255 and step 16 gives 255-225=30.
                    Dim alpha As Short = CShort(255 - ((255 \ Me.animationStepsTotal) * (Me.animationStepCurrent - 1)))

                    Me.AnimationStageAfter.Initialize(alpha, animationImageRect, targetRect)

                    ' Draw the image
                    '
                    Me.ControlUIElement.Draw(pe.Graphics, pe.ClipRectangle, Not Me.GetStyle(ControlStyles.DoubleBuffer), Me.AlphaBlendMode)

                Case AnimationTypes.ExplorerBarExpand
                    If Me.animationIgnoreNextPaint Then
                        Me.animationIgnoreNextPaint = False
                        Return
                    End If
                    If Me.animationImage Is Nothing Then
                        Return
                    End If

                    ' Uses the same strip and target as a collapse, but the height grows; the
                    ' groups below move down by the height gained since the last paint.
                    Dim groupHeight As Integer = Me.AnimatedExplorerBarStyleGroupHeight
                    Dim animationImageRect As New Rectangle(New Point(0, Me.animationRect.Height - groupHeight), New Size(Me.animationRect.Width, groupHeight))
                    Dim targetRect As New Rectangle(Me.animationRect.Location, New Size(Me.animationRect.Width, groupHeight))

                    ' Move the subsequent groups as well
                    Dim offset As Integer = groupHeight - Me.animationLastGroupHeight
                    Me.animationLastGroupHeight = groupHeight

                    Dim i As Integer = Me.AnimationGroup.Index + 1
                    While i < Me.Groups.Count
                        If Not Me.Groups(i).UIElement Is Nothing Then
                            Me.Groups(i).UIElement.Offset(0, offset, True)

                            ' Move the container control.
                            '
                            If Me.Groups(i).IsControlContainer AndAlso Not Me.Groups(i).Container Is Nothing AndAlso Me.Groups(i).Expanded Then
                                Dim loc As Point = Me.Groups(i).Container.Location
                                Me.Groups(i).Container.Location = New Point(loc.X, loc.Y + offset)
                            End If
                        End If

                        i += 1
                    End While

                    ' The expand fades in as it goes. With 16 steps, step 1 gives 15 and step 16
                    ' gives 240, because the integer division drops the remainder.
                    Dim alpha As Short = CShort((255 \ Me.animationStepsTotal) * Me.animationStepCurrent)

                    Me.AnimationStageAfter.Initialize(alpha, animationImageRect, targetRect)

                    ' Draw the image
                    '
                    Me.ControlUIElement.Draw(pe.Graphics, pe.ClipRectangle, Not Me.GetStyle(ControlStyles.DoubleBuffer), Me.AlphaBlendMode)


                Case AnimationTypes.None
                    Return
            End Select
        End Sub

        ''' <summary>
        ''' Renders only the group's outer item area element into a bitmap of that element's size.
        ''' The translate transform shifts the element's control coordinates so that its top-left
        ''' corner lands at the bitmap origin. The stage used by both explorer bar paint cases is
        ''' created here as well. When the element is missing or has no width or height, neither the
        ''' image nor the stage is replaced.
        ''' </summary>
        Private Sub SetAnimationImage(ByVal group As UltraExplorerBarGroup)
            Dim itemAreaOuterElem As ItemAreaOuterUIElement = TryCast(UltraExplorerBarUtility.GetGroupUIElement(group).GetDescendant(GetType(ItemAreaOuterUIElement)), ItemAreaOuterUIElement)
            If Not itemAreaOuterElem Is Nothing Then

                ' Create the image only if we have a non-empty rectangle.
                ' 
                If itemAreaOuterElem.Rect.Width > 0 Then
                    If itemAreaOuterElem.Rect.Height > 0 Then
                        ' Take a snap shot of the group's item area element only.
                        '
                        Dim g As Graphics = Nothing
                        Me.animationImage = New Bitmap(itemAreaOuterElem.Rect.Size.Width, itemAreaOuterElem.Rect.Size.Height)
                        g = Graphics.FromImage(Me.animationImage)
                        g.TranslateTransform(-itemAreaOuterElem.Rect.Left, -itemAreaOuterElem.Rect.Top)
                        ' Use RenderingOrigin so we won't lose our Brush orientation
                        g.RenderingOrigin = New Point(-itemAreaOuterElem.Rect.Left, -itemAreaOuterElem.Rect.Top)

                        itemAreaOuterElem.Draw(g, New Rectangle(itemAreaOuterElem.Rect.Location, itemAreaOuterElem.Rect.Size), False, Me.AlphaBlendMode)

                        g.Dispose()

                        ' Initialize the group collapsing stage of the animation here
                        '
                        Me._animationStageAfter = New AnimationStage(Me.animationImage)
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Shows or hides each direct child that is an UltraControlBase and leaves other controls
        ''' untouched.
        ''' </summary>
        Private Sub SetVisibleStatusOfContainedControls(ByVal visible As Boolean)
            For Each childControl As Control In Me.Controls
                If TypeOf childControl Is UltraControlBase Then
                    childControl.Visible = visible
                End If
            Next childControl
        End Sub

#End Region ' Animate Group Selection/Expansion

#Region "CanShow(FewerMore)NavigationButtons"

        ''' <summary>
        ''' More navigation buttons can be offered only when at least one group is visible and
        ''' NavigationMaxGroupHeaders is not -1.
        ''' </summary>
        Friend ReadOnly Property CanShowMoreNavigationButtons() As Boolean
            Get
                Return Me.VisibleGroups.Count > 0 AndAlso Not Me.NavigationMaxGroupHeaders = -1
            End Get
        End Property

        ''' <summary>
        ''' Fewer buttons can be offered only when there are visible groups and at least one group
        ''' header is shown in the navigation area.
        ''' </summary>
        Friend ReadOnly Property CanShowFewerNavigationButtons() As Boolean
            Get
                Return Me.VisibleGroups.Count > 0 AndAlso Me.Metrics.NavigationPane.NavigationGroupHeaderCount > 0
            End Get
        End Property

#End Region ' CanShow(FewerMore)NavigationButtons

#Region "Context Menus"

#Region "GroupHeaderContextMenu"

        ''' <summary>
        ''' The menu is built and given the standard group entries on first access, then reused. The
        ''' item area menu below is a separate instance filled by the same method.
        ''' </summary>
        Friend ReadOnly Property GroupHeaderContextMenu() As Infragistics.Win.IGControls.IGContextMenu
            Get
                If Me._groupHeaderContextMenu Is Nothing Then
                    Me._groupHeaderContextMenu = New Infragistics.Win.IGControls.IGContextMenu
                    Me.PopulateGroupMenuWithStandardItems(Me._groupHeaderContextMenu)
                End If
                Return Me._groupHeaderContextMenu
            End Get
        End Property

#End Region 'GroupHeaderContextMenu

#Region "GroupItemAreaContextMenu"

        Friend ReadOnly Property GroupItemAreaContextMenu() As Infragistics.Win.IGControls.IGContextMenu
            Get
                If Me._groupItemAreaContextMenu Is Nothing Then
                    Me._groupItemAreaContextMenu = New Infragistics.Win.IGControls.IGContextMenu
                    Me.PopulateGroupMenuWithStandardItems(Me._groupItemAreaContextMenu)
                End If
                Return Me._groupItemAreaContextMenu
            End Get
        End Property

#End Region 'GroupItemAreaContextMenu

#Region "ItemContextMenu"

        ''' <summary>
        ''' The menu is built once with Remove and Rename entries wired to their handlers. Each
        ''' entry's MergeOrder comes from its ContextMenuItemType, which places it when menus are
        ''' merged.
        ''' </summary>
        Friend ReadOnly Property ItemContextMenu() As Infragistics.Win.IGControls.IGContextMenu
            Get
                If Me._itemContextMenu Is Nothing Then
                    Me._itemContextMenu = New Infragistics.Win.IGControls.IGContextMenu

                    Dim newItem As MenuItem = Nothing

                    newItem = New Infragistics.Win.IGControls.IGMenuItem(SR.GetString("ContextMenu_RemoveItem"), AddressOf Me.OnContextMenuRemoveItem)
                    newItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.RemoveItem)
                    Me._itemContextMenu.MenuItems.Add(newItem)

                    newItem = New Infragistics.Win.IGControls.IGMenuItem(SR.GetString("ContextMenu_RenameItem"), AddressOf Me.OnContextMenuRenameItem)
                    newItem.MergeOrder = UltraExplorerBarUtility.ContextMenuItemTypeToMergeOrder(ContextMenuItemType.RenameItem)
                    Me._itemContextMenu.MenuItems.Add(newItem)
                End If
                Return Me._itemContextMenu
            End Get
        End Property

#End Region 'ItemContextMenu

#Region "LastContextMenuGroup"

        ''' <summary>
        ''' A stored group found disabled is cleared rather than just skipped, so it stays forgotten
        ''' even if it is enabled again later, until the setter assigns a group.
        ''' </summary>
        Friend Property LastContextMenuGroup() As UltraExplorerBarGroup
            Get
                ' Don't return a disabled group. The commands on the context menu act
                ' on the returned group, which wouldn't work for a disabled group since
                ' a disabled group can't be modified.
                ' 
                If Not Me._lastContextMenuGroup Is Nothing AndAlso Not Me._lastContextMenuGroup.EnabledResolved Then
                    Me._lastContextMenuGroup = Nothing
                End If

                Return Me._lastContextMenuGroup
            End Get
            Set(ByVal value As UltraExplorerBarGroup)
                Me._lastContextMenuGroup = value
            End Set
        End Property

#End Region 'LastContextMenuGroup

#Region "LastContextMenuItem"

        ''' <summary>
        ''' Follows the same rule as LastContextMenuGroup: a stored item whose resolved settings are
        ''' disabled is cleared on read and is not returned again until reassigned.
        ''' </summary>
        Friend Property LastContextMenuItem() As UltraExplorerBarItem
            Get
                ' Don't return a disabled item. The commands on the context menu act
                ' on the returned item, which wouldn't work for a disabled item since
                ' disabled items can't be modified. 
                ' 
                If Not Me._lastContextMenuItem Is Nothing AndAlso Not Me._lastContextMenuItem.SettingsResolved.Enabled Then
                    Me._lastContextMenuItem = Nothing
                End If

                Return Me._lastContextMenuItem
            End Get
            Set(ByVal value As UltraExplorerBarItem)
                Me._lastContextMenuItem = value
            End Set
        End Property

#End Region 'LastContextMenuItem

#End Region 'ContextMenus

    End Class 'UltraExplorerBar

End Namespace
