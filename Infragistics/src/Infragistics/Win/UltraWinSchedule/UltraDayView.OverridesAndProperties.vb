#Region "Imports..."
Imports Infragistics.Shared
Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports System.Reflection
Imports System.Drawing.Design
Imports Infragistics.Shared.Serialization
Imports System.Runtime.InteropServices

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinSchedule.DayView

#End Region

Namespace Infragistics.Win.UltraWinSchedule

#Region "UltraDayView Class"
    Partial Public Class UltraDayView
        Inherits UltraScheduleControlBase
        Implements Infragistics.Shared.IUltraLicensedComponent, ISelectionManager, ISilentTextBoxOwner, IEmbeddableEditorOwner

#Region "Protected Overrides Methods..."

        ''' <summary>
        ''' Managed resources are only released when disposing is true. The base Dispose is always
        ''' called.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then

                If Me.license IsNot Nothing Then
                    Me.license.Dispose()
                    Me.license = Nothing
                End If

                ' Handlers are removed before the scroll bar is disposed, so no scroll events
                ' reach this control during or after its disposal.
                If Not Me._timeSlotScrollBar Is Nothing Then
                    RemoveHandler Me._timeSlotScrollBar.Scroll, Me.ScrollHandler
                    RemoveHandler Me._timeSlotScrollBar.ValueChanged, Me.ScrollValueChangedHandler
                    Me._timeSlotScrollBar.Dispose()
                    Me._timeSlotScrollBar = Nothing
                End If

                If Not _columnGroupScrollBar Is Nothing Then
                    RemoveHandler _columnGroupScrollBar.Scroll, AddressOf Me.OnColumnGroupScroll
                    RemoveHandler _columnGroupScrollBar.ValueChanged, AddressOf Me.OnColumnGroupScrollValueChanged
                    _columnGroupScrollBar.Dispose()
                    _columnGroupScrollBar = Nothing
                End If

                If Not Me._reminderImage Is Nothing Then
                    _reminderImage.Dispose()
                    _reminderImage = Nothing
                End If

                If Me._dragCursor IsNot Nothing Then
                    Me._dragCursor.Dispose()
                    Me._dragCursor = Nothing
                End If

                If Me._dragPlusCursor IsNot Nothing Then
                    Me._dragPlusCursor.Dispose()
                    Me._dragPlusCursor = Nothing
                End If

                If Not Me._toolTip Is Nothing Then
                    Me._toolTip.Dispose()
                    _toolTip = Nothing
                End If

                ' Make sure we get rid of the inPlaceApptEditManager before we dispose
                ' of the owners collection. Owners collection's Disposed event handler 
                ' needs to cleanup appointments with pooled elements. That happens in
                ' the inPlaceApptEditManager's OnDispose method.
                '
                If _inPlaceApptEditManager IsNot Nothing Then
                    _inPlaceApptEditManager.OnDispose()
                    _inPlaceApptEditManager = Nothing
                End If

                ' Each appearance holder is unhooked from SubObjectPropChangeHandler before it is
                ' reset. Resetting it afterwards therefore cannot call back into a control that is
                ' being torn down.
                If appearanceHolder IsNot Nothing Then
                    RemoveHandler appearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
                    appearanceHolder.Reset()
                    appearanceHolder = Nothing
                End If

                If allDayEventAreaAppearanceHolder IsNot Nothing Then
                    RemoveHandler allDayEventAreaAppearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
                    allDayEventAreaAppearanceHolder.Reset()
                    allDayEventAreaAppearanceHolder = Nothing
                End If

                If editAppearanceHolder IsNot Nothing Then
                    RemoveHandler editAppearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
                    editAppearanceHolder.Reset()
                    editAppearanceHolder = Nothing
                End If

                If nonWorkingHourTimeSlotAppearanceHolder IsNot Nothing Then
                    RemoveHandler nonWorkingHourTimeSlotAppearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
                    nonWorkingHourTimeSlotAppearanceHolder.Reset()
                    nonWorkingHourTimeSlotAppearanceHolder = Nothing
                End If

                If selectedTimeSlotAppearanceHolder IsNot Nothing Then
                    RemoveHandler selectedTimeSlotAppearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
                    selectedTimeSlotAppearanceHolder.Reset()
                    selectedTimeSlotAppearanceHolder = Nothing
                End If

                If selectedVisibleDayAppearanceHolder IsNot Nothing Then
                    RemoveHandler selectedVisibleDayAppearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
                    selectedVisibleDayAppearanceHolder.Reset()
                    selectedVisibleDayAppearanceHolder = Nothing
                End If

                If workingHourTimeSlotAppearanceHolder IsNot Nothing Then
                    RemoveHandler workingHourTimeSlotAppearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
                    workingHourTimeSlotAppearanceHolder.Reset()
                    workingHourTimeSlotAppearanceHolder = Nothing
                End If

                If timeSlotDescriptorAppearanceHolder IsNot Nothing Then
                    RemoveHandler timeSlotDescriptorAppearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
                    timeSlotDescriptorAppearanceHolder.Reset()
                    timeSlotDescriptorAppearanceHolder = Nothing
                End If

                If Me.defaultEditor IsNot Nothing Then
                    ' HookEditorEvents is called with True on each editor just before that editor
                    ' is disposed.
                    Me.HookEditorEvents(Me.defaultEditor, True)
                    Me.defaultEditor.Dispose()
                    Me.defaultEditor = Nothing
                End If

                If Me._appointmentEditor IsNot Nothing Then
                    Me.HookEditorEvents(Me._appointmentEditor, True)
                    Me._appointmentEditor.Dispose()
                    Me._appointmentEditor = Nothing
                End If

                If Me._appointmentEditorControl IsNot Nothing Then
                    Dim editorProvider As IProvidesEmbeddableEditor = TryCast(Me._appointmentEditorControl, IProvidesEmbeddableEditor)
                    Me.HookEditorEvents(editorProvider.Editor, True)
                    DirectCast(Me._appointmentEditorControl, Component).Dispose()
                    Me._appointmentEditorControl = Nothing
                End If

                If Me.currentTimeIndicatorTimer IsNot Nothing Then
                    ' The tick handler is removed before the timer is disposed, so a pending tick
                    ' cannot call back into the control.
                    RemoveHandler Me.currentTimeIndicatorTimer.Tick, AddressOf Me.OnCurrentTimeIndicatorTimerTick
                    Me.currentTimeIndicatorTimer.Dispose()
                    Me.currentTimeIndicatorTimer = Nothing
                End If
            End If

            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Returns the <see cref="Infragistics.Win.UltraWinSchedule.DayView.UltraDayViewUIElement"/> used by the <b>UltraDayView</b> to
        ''' display child elements and handle the drawing of the control.
        ''' </summary>
        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                ' The main element is created on first access and then reused for the life of the
                ' control.
                If mainElement Is Nothing Then
                    mainElement = New DayView.UltraDayViewUIElement(Me)
                End If

                Return mainElement

            End Get
        End Property

        Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size

            Get
                ' This is the size a newly placed control gets: 224 by 168 pixels.
                Return New Size(224, 168)
            End Get

        End Property

        Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean

            If Not Me.ContainsFocus Then
                Return False
            End If

            ' A key that has a mapping for the current state is treated as an input key, so keys
            ' such as arrows and Tab reach OnKeyDown instead of being taken for dialog navigation.
            ' This only applies while focus is inside the control.
            If KeyActionMappings.IsKeyMapped(keyData, CInt(Me.CurrentState)) Then
                Return True
            End If

            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)

            MyBase.OnFontChanged(e)

            ' Cached heights depend on the font, so a font change forces them to be measured
            ' again.
            Me.DirtyCachedHeights()

        End Sub

        Protected Overrides Sub OnPropertyChanged(ByVal e As Infragistics.Win.PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)

            ' The property id can come from either of two enum types, so its type is checked
            ' before it is cast. FlatMode, ShowOwnerHeader and GroupingStyle change cached
            ' heights.
            If TypeOf e.ChangeInfo.PropId Is UltraControlPropIds Then
                Select Case CType(e.ChangeInfo.PropId, UltraControlPropIds)
                    Case UltraControlPropIds.FlatMode
                        Me.DirtyCachedHeights()
                End Select
            ElseIf TypeOf e.ChangeInfo.PropId Is PropertyIds Then
                Select Case CType(e.ChangeInfo.PropId, PropertyIds)
                    Case PropertyIds.ShowOwnerHeader, PropertyIds.GroupingStyle
                        Me.DirtyCachedHeights()

                End Select
            End If

        End Sub

        Protected Overrides Sub OnResize(ByVal eventArgs As System.EventArgs)
            MyBase.OnResize(eventArgs)

            ' Reset the scroll bar metrics because in RoundedFixedStyle.Variable style
            ' rectangle may change and so will the resolved corners.
            '
            Me.ResetTimeSlotScrollbarMetrics()
            Me.ResetColumnGroupScrollbarMetrics()

            ' A new client size changes the time slot and descriptor area heights, so both are
            ' measured again.
            Me.timeSlotHeightDirty = True
            Me.TimeSlotDescriptorAreaMetrics.HeightDirty = True
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)

            If e.Handled Then
                Return
            End If

            Dim editor As EmbeddableEditorBase = EditorInfoProvider.GetEditor(Me.editModeActivity)

            ' Keys are forwarded only to an editor that is in edit mode but cannot take focus
            ' itself. Such an editor receives its keys through this control.
            If editor IsNot Nothing AndAlso _
                editor.IsInEditMode AndAlso _
                Not editor.CanFocus Then

                Me.EmbeddableEditorOwner.RaiseKeyDown(e)

                ' A key the editor consumed is not also used for the drag copy toggle below.
                If e.Handled Then
                    Return
                End If
            End If

            ' Ctrl during an appointment drag switches it to copy mode. Key down checks the Ctrl
            ' modifier, so any key pressed while Ctrl is held re-enters copy mode. Key up only
            ' leaves it when the Ctrl key itself is released.
            If Not Me._appointmentDragData Is Nothing AndAlso _
                e.Control Then

                ' Handle the ctrl key for dragging so the user can 
                ' toggle copy mode.
                Me.ProcessAppointmentDragControlKey(True)

                ' dirty the child elements and reposition to reflect
                ' the new state.
                Me.ControlUIElement.DirtyChildElements(True)
                ' Update repaints synchronously so the copy or move state shows before the cursor
                ' changes.
                Me.Update()
                System.Windows.Forms.Cursor.Current = Me.DragPlusCursor

                e.Handled = True
            End If
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)

            If e.Handled Then
                Return
            End If

            Dim editor As EmbeddableEditorBase = EditorInfoProvider.GetEditor(Me.editModeActivity)

            If editor IsNot Nothing AndAlso _
                editor.IsInEditMode AndAlso _
                Not editor.CanFocus Then

                Me.EmbeddableEditorOwner.RaiseKeyPress(e)

                If e.Handled Then
                End If
            End If
        End Sub

        Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)

            MyBase.OnKeyUp(e)

            If e.Handled Then
                Return
            End If

            Dim editor As EmbeddableEditorBase = EditorInfoProvider.GetEditor(Me.editModeActivity)

            If editor IsNot Nothing AndAlso _
                editor.IsInEditMode AndAlso _
                Not editor.CanFocus Then

                Me.EmbeddableEditorOwner.RaiseKeyUp(e)

                If e.Handled Then
                    Return
                End If
            End If

            ' This is the release of Ctrl, which returns the drag to move mode and the plain drag
            ' cursor.
            If Not Me._appointmentDragData Is Nothing AndAlso _
                e.KeyCode = Keys.ControlKey Then

                ' Handle the ctrl key for dragging so the user can 
                ' toggle copy mode.
                Me.ProcessAppointmentDragControlKey(False)

                ' dirty the child elements and reposition to reflect
                ' the new state.
                Me.ControlUIElement.DirtyChildElements(True)
                Me.Update()
                System.Windows.Forms.Cursor.Current = Me.DragCursor

            End If

        End Sub

        ''' <summary>
        ''' Raises the DoubleClick event.
        ''' </summary>
        ''' <param name="e">An EventArgs that contains the event data.</param>
        ''' <seealso cref="UltraDayView.MouseDown">MouseDown</seealso>
        ''' <seealso cref="UltraDayView.OnMouseDown">OnMouseDown</seealso>
        Protected Overrides Sub OnDoubleClick(ByVal e As System.EventArgs)
            MyBase.OnDoubleClick(e)

            Debug.Assert(Not Me.DoubleClickReceived, "Did we receive the Mouse Down before this Double Click?")

            Me.DoubleClickReceived = True

        End Sub

        ''' <summary>
        ''' Raises the MouseDown event.
        ''' </summary>
        ''' <param name="e">A MouseEventArgs that contains the event data.</param>
        ''' <seealso cref="UltraDayView.MouseDown">MouseDown</seealso>
        ''' <seealso cref="UltraDayView.DoubleClick">DoubleClick</seealso>
        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)

            ' Set the ActiveOwner to the owner clicked on
            If Me.ControlUIElement IsNot Nothing AndAlso GroupingStyle <> DayViewGroupingStyle.NoGrouping Then

                Dim clickPoint As Point = New Point(e.X, e.Y)

                Dim element As UIElement = Me.ControlUIElement.ElementFromPoint(clickPoint)

                If element IsNot Nothing Then

                    Dim clickedOwner As Owner = TryCast(element.GetContext(GetType(Owner)), Owner)

                    Dim item As Infragistics.Shared.ISelectableItem = element.SelectableItem

                    ' An owner is only activated when the element under the mouse has a selectable
                    ' item. Clicks on headers or other non-selectable parts of an owner's column
                    ' leave the active owner as it is.
                    If clickedOwner IsNot Nothing AndAlso clickedOwner IsNot Me.ActiveOwner AndAlso item IsNot Nothing Then

                        Dim makeOwnerActive As Boolean = True

                        If item IsNot Nothing Then
                            ' With Ctrl or Shift held, an appointment or holiday click only
                            ' switches owner when nothing of that kind is selected yet. This lets
                            ' a multi-selection grow without jumping to another owner. Shift on a
                            ' time slot or visible day keeps the current owner so the range
                            ' extends within it, while Ctrl alone still switches.
                            If ((Control.ModifierKeys And Keys.Control) = Keys.Control) _
                                OrElse ((Control.ModifierKeys And Keys.Shift) = Keys.Shift) Then
                                If TypeOf item Is Appointment Then
                                    makeOwnerActive = Me.CalendarInfo.SelectedAppointments.Count = 0
                                ElseIf TypeOf item Is Holiday Then
                                    makeOwnerActive = Me.CalendarInfo.SelectedHolidays.Count = 0
                                ElseIf TypeOf item Is SelectableTimeSlot Then
                                    If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                                        makeOwnerActive = False
                                    End If
                                ElseIf TypeOf item Is VisibleDay Then
                                    If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                                        makeOwnerActive = False
                                    End If
                                End If
                            End If
                        End If

                        If makeOwnerActive Then
                            ' Selections are cleared before the ActiveOwner assignment, and the
                            ' setter clears again with its own flags once the change is accepted.
                            Me.ClearSelections(False, True, True, False, False)
                            Me.ActiveOwner = clickedOwner
                        End If

                    End If

                End If

            End If

            ' This is reset on every mouse down. OnDoubleClick asserts it is still false, which
            ' depends on Windows Forms delivering MouseDown before DoubleClick.
            Me.DoubleClickReceived = False

            ' A click ends in-place editing unless it lands on an embeddable editor element or on
            ' one of its descendants. The walk up through parents is needed because the hit
            ' element is often a child inside the editor's element.
            If Not Me.editModeActivity Is Nothing AndAlso Not Me.ControlUIElement Is Nothing Then
                Dim exitEditMode As Boolean = True
                Dim elem As UIElement = Me.ControlUIElement.ElementFromPoint(New Point(e.X, e.Y))
                While Not elem Is Nothing
                    If TypeOf elem Is EmbeddableUIElementBase Then
                        exitEditMode = False
                        Exit While
                    End If
                    elem = elem.Parent
                End While

                If exitEditMode Then
                    Me.EditorInfoProvider.ExitEditMode(True)
                End If
            End If

            ' The base mouse-down processing runs only after the active owner and edit mode have
            ' been settled for this click.
            MyBase.OnMouseDown(e)

        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseWheel(e)

            ' Disable mouse wheel support when in edit mode
            '
            If Me.IsInEditMode Then
                Return
            End If

            ' Each 120-unit wheel notch scrolls by the system's wheel-scroll line count, and the
            ' sign is flipped so rolling forward scrolls up. With 3 scroll lines, a Delta of 120
            ' gives ScrollBy(-3) and a Delta of -240 gives ScrollBy(6). Integer division drops
            ' partial notches, so a Delta of 60 scrolls nothing.
            Me.ScrollBy(-1 * ((e.Delta \ 120) * System.Windows.Forms.SystemInformation.MouseWheelScrollLines))

            ' The scroll bar is reconfigured after scrolling so its thumb shows the new position.
            Me.ConfigureTimeSlotScrollBar()
        End Sub

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)

            ' Property changes are ignored until the control has been created.
            If Not Me.Created Then
                Return
            End If

            Dim propId As System.Enum = Nothing

            If Me.HasAppearance AndAlso _
                propChangeInfo.Source Is Me.appearanceHolder.RootAppearance Then

                ' Only a font change affects cached heights. Any other change to the main
                ' appearance just repaints.
                If Not propChangeInfo.FindPropId(AppearancePropIds.FontData) Is Nothing Then
                    Me.DirtyCachedHeights()
                End If

                Me.ControlUIElement.Invalidate(True)

            End If

            If Me.HasTimeSlotDescriptorAppearance AndAlso propChangeInfo.Source Is Me.timeSlotDescriptorAppearanceHolder.RootAppearance Then

                ' Only a change to the font size or name changes the descriptor area's width and
                ' the time slot height. Other appearance changes just re-layout the child
                ' elements.
                If Not propChangeInfo.FindPropId(FontDataPropIds.SizeInPoints) Is Nothing OrElse _
                    Not propChangeInfo.FindPropId(FontDataPropIds.Name) Is Nothing Then
                    Me.TimeSlotDescriptorAreaMetrics.WidthDirty = True

                    Me.timeSlotHeightDirty = True
                End If

                Me.ControlUIElement.DirtyChildElements()
            End If

            If Me.HasAllDayEventAreaAppearance AndAlso propChangeInfo.Source Is Me.allDayEventAreaAppearanceHolder.RootAppearance Then

                ' Only a change to the font size or name re-lays out the all-day event area.
                If Not propChangeInfo.FindPropId(FontDataPropIds.SizeInPoints) Is Nothing OrElse _
                    Not propChangeInfo.FindPropId(FontDataPropIds.Name) Is Nothing Then
                    Me.AllDayEventManager.Dirty = True
                End If

                Me.ControlUIElement.DirtyChildElements()
            End If

            ' A VisibleDays change at design time is kept from reaching the base and from raising
            ' a property change, so deserializing the designer's settings fires no events. Every
            ' other source and every runtime change passes through.
            Dim blockNotification As Boolean = Not propChangeInfo Is Nothing AndAlso Me.DesignMode AndAlso TypeOf propChangeInfo.PropId Is PropertyIds AndAlso CType(propChangeInfo.PropId, PropertyIds) = PropertyIds.VisibleDays

            ' Don't do this in DesignMode, because our properties will be deserialized. We don't want any events raised during deserialization
            If Not blockNotification Then
                MyBase.OnSubObjectPropChanged(propChangeInfo)
            End If

            ' This is an If/ElseIf chain, so the first matching source decides which property id
            ' is reported. If one appearance object from the Appearances collection backs more
            ' than one holder, only the earliest branch here is notified.
            If Me.HasAllDayEventAreaAppearance _
            AndAlso propChangeInfo.Source Is Me.allDayEventAreaAppearanceHolder.RootAppearance Then
                propId = PropertyIds.AllDayEventAreaAppearance
                Me.ControlUIElement.Invalidate()
            ElseIf Me.HasAppearance AndAlso propChangeInfo.Source Is Me.appearanceHolder.RootAppearance Then
                propId = PropertyIds.Appearance
            ElseIf Me.HasEditAppearance AndAlso propChangeInfo.Source Is Me.editAppearanceHolder.RootAppearance Then
                propId = PropertyIds.EditAppearance
            ElseIf Me.HasNonWorkingHourTimeSlotAppearance AndAlso propChangeInfo.Source Is Me.nonWorkingHourTimeSlotAppearanceHolder.RootAppearance Then
                propId = PropertyIds.NonWorkingHourTimeSlotAppearance
                Me.ControlUIElement.Invalidate()
            ElseIf Me.HasSelectedVisibleDayAppearance AndAlso propChangeInfo.Source Is Me.selectedVisibleDayAppearanceHolder.RootAppearance Then
                propId = PropertyIds.SelectedVisibleDayAppearance
                Me.ControlUIElement.Invalidate()
            ElseIf Me.HasSelectedTimeSlotAppearance AndAlso propChangeInfo.Source Is Me.selectedTimeSlotAppearanceHolder.RootAppearance Then
                propId = PropertyIds.SelectedTimeSlotAppearance
                Me.ControlUIElement.Invalidate()
            ElseIf propChangeInfo.Source Is Me.TimeSlots Then
                propId = PropertyIds.TimeSlots
            ElseIf propChangeInfo.Source Is Me.VisibleDays Then
                propId = PropertyIds.VisibleDays
            ElseIf Me.HasWorkingHourTimeSlotAppearance AndAlso propChangeInfo.Source Is Me.workingHourTimeSlotAppearanceHolder.RootAppearance Then
                propId = PropertyIds.WorkingHourTimeSlotAppearance
                Me.ControlUIElement.Invalidate()
            Else
                ' Changes from any other source have already gone to the base handler above, but
                ' no property change is raised for them here.
                Return
            End If

            ' Don't do this in DesignMode, because our properties will be deserialized. We don't want any events raised during deserialization
            If Not blockNotification Then
                Me.NotifyPropChange(propId, propChangeInfo)
            End If
        End Sub

        ''' <summary>
        ''' Fired when the <see cref="UltraDayView"/> is about to display a tooltip for the mouse hovered appointment element.
        ''' </summary>
        ''' <param name="e">A <see cref="DisplayAppointmentDialogEventArgs"/> containing event data.</param>
        Protected Overrides Sub OnBeforeDisplayAppointmentDialog(ByVal e As DisplayAppointmentDialogEventArgs)

            ' When the dialog is about to show, the hover tooltip is hidden so it does not overlap
            ' the dialog.
            If Not e.Cancel Then
                Me.ToolTip.InitialDelay = 0
                Me.ToolTip.Hide()
            End If

        End Sub

#End Region ' Protected Overrides Methods

#Region "Public/Hide Properties"

        ''' <summary>
        ''' Returns/sets the current <see cref="Infragistics.Win.UltraWinSchedule.Owner"></see>.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">When the <b>UltraDayView</b> is grouped by owner (<see cref="DayView.DayViewGroupingStyle.Owner"/>), this property can be used to set the focus to a specifc <b>Owner</b>.</p>
        ''' </remarks>
        <Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Property ActiveOwner() As Owner
            Get
                Return Me._activeOwner
            End Get
            Set(ByVal Value As Owner)
                ' Assigning the same owner again raises no events and clears no selection.
                If Me._activeOwner Is Value Then
                    Return
                End If

                ' Notify that we are about to make the change allowing
                ' the user to cancel it
                '
                Dim args As New BeforeActiveOwnerChangedEventArgs(Value)
                ' Listeners may cancel the change here. When they do, the owner, the selections
                ' and the display stay as they were.
                Me.FireEvent(DayViewEventIds.BeforeActiveOwnerChanged, args)

                ' If the change wasn't canceled, set the active
                ' owner on the control.
                '
                If Not args.Cancel Then
                    Me._activeOwner = Value

                    ' Selections are only cleared once the change has been accepted, then the
                    ' after event and the property change follow.
                    Me.ClearSelections(False, False, False, True, True)

                    ' Notify the that active owner has changed
                    ' 
                    Me.Invalidate()
                    Me.FireEvent(DayViewEventIds.AfterActiveOwnerChanged, New AfterActiveOwnerChangedEventArgs(Me._activeOwner))
                    Me.NotifyPropChange(PropertyIds.ActiveOwner)
                End If
            End Set
        End Property

#Region "AllDayEventAreaAppearance"

        ''' <summary>
        ''' Specifies the <see cref="Appearance"/> settings for the All-Day-Event-Area.
        ''' </summary>
        <LocalizedDescription("LD_UltraDayView_P_AllDayEventAreaAppearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        <LocalizedCategory("LC_Appearance")> _
        Public Property AllDayEventAreaAppearance() As AppearanceBase
            Get
                If Me.allDayEventAreaAppearanceHolder Is Nothing Then
                    Me.allDayEventAreaAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.allDayEventAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' The collection is reassigned on every read so the holder always follows the
                ' control's current Appearances collection.
                Me.allDayEventAreaAppearanceHolder.Collection = Me.Appearances

                Return Me.allDayEventAreaAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' The holder is reassigned when it has no appearance yet or when a different
                ' appearance object is given. Re-setting the same object does nothing.
                If Me.allDayEventAreaAppearanceHolder Is Nothing OrElse Not Me.allDayEventAreaAppearanceHolder.HasAppearance OrElse value IsNot Me.allDayEventAreaAppearanceHolder.Appearance Then
                    If Me.allDayEventAreaAppearanceHolder Is Nothing Then
                        Me.allDayEventAreaAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.allDayEventAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.allDayEventAreaAppearanceHolder.Collection = Me.Appearances

                    Me.allDayEventAreaAppearanceHolder.Appearance = value

                    ' Changing the appearance can change the all-day area's text size, so its
                    ' layout is marked dirty.
                    Me.AllDayEventManager.Dirty = True
                    Me.Invalidate()

                    Me.NotifyPropChange(PropertyIds.AllDayEventAreaAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the <see cref="AllDayEventAreaAppearance"/> property has been set.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasAllDayEventAreaAppearance() As Boolean
            Get
                Return (Me.allDayEventAreaAppearanceHolder IsNot Nothing AndAlso Me.allDayEventAreaAppearanceHolder.HasAppearance)
            End Get

        End Property

        ''' <summary>
        ''' Returns true if the <see cref="AllDayEventAreaAppearance"/> property needs to be serialized
        ''' </summary>
        Protected Function ShouldSerializeAllDayEventAreaAppearance() As Boolean
            Return Me.HasAllDayEventAreaAppearance AndAlso _
                Me.allDayEventAreaAppearanceHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Resets the <b>AllDayEventAreaAppearance</b> to its default state.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAllDayEventAreaAppearance()
            If Me.HasAllDayEventAreaAppearance Then
                Me.allDayEventAreaAppearanceHolder.Reset()
                Me.ControlUIElement.Invalidate()
            End If
        End Sub

#End Region

#Region "AllowColumnResizing"

        ''' <summary>
        ''' Returns/Sets whether columns can be resized.
        ''' </summary>
        <LocalizedDescription("LD_UltraDayView_P_AllowColumnResizing")> _
        <LocalizedCategory("LC_Appearance")> _
        Public Property AllowColumnResizing() As DefaultableBoolean

            Get
                Return Me._allowColumnResizing
            End Get
            Set(ByVal value As DefaultableBoolean)
                If value <> Me._allowColumnResizing Then
                    ' Only a value that differs is validated. A value outside DefaultableBoolean
                    ' throws, and the stored setting is left unchanged.
                    If Not [Enum].IsDefined(GetType(DefaultableBoolean), CObj(value)) Then
                        Throw New ArgumentOutOfRangeException()
                    End If

                    Me._allowColumnResizing = value
                    Me.ControlUIElement.DirtyChildElements()
                    Me.NotifyPropChange(PropertyIds.AllowColumnResizing)

                End If
            End Set

        End Property

        ''' <summary>
        ''' Returns true if the AllowColumnResizing property should be serialized
        ''' </summary>
        Protected Function ShouldSerializeAllowColumnResizing() As Boolean
            Return Me._allowColumnResizing <> DefaultableBoolean.Default
        End Function

        ''' <summary>
        ''' Resets the <b>AllowColumnResizing</b> to its default state.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAllowColumnResizing()
            Me.AllowColumnResizing = DefaultableBoolean.Default
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property AllowColumnResizingResolved() As Boolean
            Get
                Select Case Me._allowColumnResizing
                    Case DefaultableBoolean.True
                        Return True

                    Case DefaultableBoolean.False
                        Return False

                    Case DefaultableBoolean.Default
                End Select

                ' Default resolves to True only when the view is grouped. For example, Default
                ' with NoGrouping gives False, and Default with Owner grouping gives True.
                Return Me._groupingStyle <> DayViewGroupingStyle.NoGrouping
            End Get
        End Property

#End Region ' AllowColumnResizing

#Region "Appearance"

        ''' <summary>
        ''' Set the Appearance properties of a object to customize the object's look.
        ''' For example, includes FontData.Name, FontData.SizeInPoints, ImageBackground Image.
        ''' </summary>
        <LocalizedDescription("LD_UltraDayView_P_Appearance")> _
        <LocalizedCategory("LC_Appearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property Appearance() As AppearanceBase
            Get
                ' Make sure we don't fire spurious Resolve calls and do the appearance
                ' initialization only as needed.
                '
                If Me.appearanceHolder Is Nothing Then
                    Me.appearanceHolder = New AppearanceHolder()
                    AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me.appearanceHolder.Collection = Me.Appearances

                Return Me.appearanceHolder.Appearance

            End Get

            Set(ByVal Value As AppearanceBase)
                If Me.appearanceHolder Is Nothing OrElse Not Me.appearanceHolder.HasAppearance OrElse Value IsNot Me.appearanceHolder.Appearance Then
                    If Me.appearanceHolder Is Nothing Then
                        Me.appearanceHolder = New AppearanceHolder()
                        AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.appearanceHolder.Collection = Me.Appearances

                    Me.appearanceHolder.Appearance = Value

                    Me.DirtyCachedHeights()
                    Me.NotifyPropChange(PropertyIds.Appearance)

                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the Appearance property has been set.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                Return Me.appearanceHolder IsNot Nothing AndAlso Me.appearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the Appearance property needs to be Serialized
        ''' </summary>
        Protected Function ShouldSerializeAppearance() As Boolean
            Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Resets the Appearance back to default state
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppearance()
            If Me.HasAppearance Then
                Me.appearanceHolder.Reset()
                Me.ControlUIElement.Invalidate()
            End If
        End Sub

#End Region ' Appearance

#Region "AutoAppointmentCreate"

        ''' <summary>
        ''' When true newly created appointments are automatically added to the <see cref="CalendarInfo.Appointments"/> collection.  By default, when user clicks and drags in <see cref="Owner"/>-specific column, <see cref="Appointment"/> is automatically created for this <b>Owner</b>.  In addition to this functionality, if AutoCreateAppointment is true, created <b>Appointment</b> is automatically added to the base collection after the user releases mouse button.
        ''' </summary>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_UltraDayView_P_AutoAppointmentCreate")> _
        Public Property AutoAppointmentCreate() As Boolean

            Get
                Return Me._autoAppointmentCreate
            End Get

            Set(ByVal Value As Boolean)
                If Value <> Me._autoAppointmentCreate Then
                    Me._autoAppointmentCreate = Value
                    Me.NotifyPropChange(PropertyIds.AutoAppointmentCreate)
                End If
            End Set


        End Property

        ''' <summary>
        ''' Resets the <b>AutoAppointmentCreate</b> to its default state.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAutoAppointmentCreate()
            Me.AutoAppointmentCreate = False
        End Sub

#End Region

#Region "AutoAppointmentDialog"

        ''' <summary>
        ''' When true, <see cref="Infragistics.Win.UltraWinSchedule.AppointmentDialog"/> is automatically displayed when the <b>Appointment</b> is selected for editing.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">This property is used to control the display of the Item Edit Dialog.  This dialog is displayed in two instances. The first occurs when the user right-clicks on a selected <b>Appointment</b>. The second is when the <b>Appointment</b> is automatically created when the user drags a time selection on the view. Notice, if the <b>Appointment</b> is autocreated, the <see cref="Appointment.IsCreated">IsCreated</see> property of the given <b>Appointment</b> will be true.</p>
        ''' <p class="note"><b>Note:</b> If the <b>Appointment</b> is autocreated, and this property is false, the appointment will not be added to the <see cref="CalendarInfo.Appointments"/> collection. In this case, set <see cref="AutoAppointmentCreate"/> property to true for the <b>Appointment</b> to be added autmatically to the base collection.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraDayView_P_AutoAppointmentDialog")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Property AutoAppointmentDialog() As Boolean

            Get
                Return Me._autoAppointmentDialog
            End Get

            Set(ByVal Value As Boolean)
                If Value <> Me._autoAppointmentDialog Then
                    Me._autoAppointmentDialog = Value
                    Me.NotifyPropChange(PropertyIds.AutoAppointmentDialog)
                End If
            End Set


        End Property

        ''' <summary>
        ''' Returns true if the AutoAppointmentDialog property needs to be serialzed 
        ''' </summary>
        Protected Function ShouldSerializeAutoAppointmentDialog() As Boolean
            ' The default is True, matching ResetAutoAppointmentDialog, so only False is
            ' serialized.
            Const default_AutoAppointmentDialog As Boolean = True

            Return Me.AutoAppointmentDialog <> default_AutoAppointmentDialog
        End Function

        ''' <summary>
        ''' Resets the <b>AutoAppointmentDialog</b> to its default state.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAutoAppointmentDialog()
            Me.AutoAppointmentDialog = True
        End Sub

#End Region

#Region "BackColor"

        ''' <summary>
        ''' BackColor is hidden from the designer and not serialized. Reads and writes pass straight
        ''' to the base property.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public Shadows Property BackColor() As Color
            Get
                Return MyBase.BackColor
            End Get

            Set(ByVal Value As Color)
                MyBase.BackColor = Value
            End Set
        End Property

#End Region ' BackColor

#Region "BackgroundImage"

        ''' <summary>
        ''' Obsolete. Returns or sets the background image displayed in the control.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        <Browsable(False)> _
        Public Overloads Overrides Property BackgroundImage() As Image

            Get
                Return MyBase.BackgroundImage
            End Get

            Set(ByVal Value As Image)
                MyBase.BackgroundImage = Value

            End Set

        End Property

#End Region ' BackgroundImage

#Region "BorderStyle"

        ''' <summary>
        ''' Returns/Sets the border style for the <b>UltraDayView</b>.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraDayView_P_BorderStyle")> _
        Public Property BorderStyle() As UIElementBorderStyle

            Get
                Return Me._borderStyle
            End Get
            Set(ByVal Value As UIElementBorderStyle)
                If Value <> Me._borderStyle Then
                    ' A value outside UIElementBorderStyle throws before anything is stored.
                    If Not [Enum].IsDefined(GetType(UIElementBorderStyle), CObj(Value)) Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_73"), CObj(Value), SR.GetString("LE_V2_Exception_139"))

                    End If
                    Me._borderStyle = Value
                    Me.ControlUIElement.DirtyChildElements()
                    Me.NotifyPropChange(PropertyIds.BorderStyle)
                End If
            End Set

        End Property

        ''' <summary>
        ''' Returns true if the BorderStyle property needs to be serialzed
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeBorderStyle() As Boolean
            Return Me._borderStyle <> UIElementBorderStyle.Default
        End Function

        ''' <summary>
        ''' Resets the <b>BorderStyle</b> to its default state.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetBorderStyle()
            Me.BorderStyle = UIElementBorderStyle.Default
        End Sub


#End Region ' BorderStyle

#Region "ColumnScrolling"

        ''' <summary>
        ''' Returns or sets whether columns scroll within their groups or across their groups.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Band (column) scrollbar is used to scroll the owners when <see cref="GroupingStyle"/> is <b>Owner</b>. This property controls how band scrollbar works when there are multiple columns per owner. In the <see cref="F:DayViewColumnScrolling.ColumnsAcrossGroups"/> mode, currently visible range of owners and the columns for the <b>Owner</b> at the edge of visible range of columns (first or last column) is considered. The <b>Owner</b> associated with the first or last column (based on the edge) is considered the primary <b>Owner</b>. The columns scrolling in this mode is based the visible columns of the primary <b>Owner</b>. In the <see cref="F:DayViewColumnScrolling.ColumnsWithinGroups"/> scrolling mode, the band scrollbar is used to scroll columns only within the <see cref="Owner"/>.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraDayView_P_ColumnScrolling")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Property ColumnScrolling() As DayViewColumnScrolling

            Get
                Return Me._columnScrolling
            End Get

            Set(ByVal value As DayViewColumnScrolling)
                If value <> Me._columnScrolling Then
                    ' A value outside DayViewColumnScrolling throws before anything is stored.
                    If Not [Enum].IsDefined(GetType(DayViewColumnScrolling), CObj(value)) Then
                        Throw New ArgumentOutOfRangeException("DayViewColumnScrolling")
                    End If

                    Me._columnScrolling = value
                    Me.DirtyColumnGroupScrollbar()
                    Me.NotifyPropChange(PropertyIds.ColumnScrolling)
                End If
            End Set

        End Property

        ''' <summary>
        ''' Returns true if the ColumnScrolling property should be serialized
        ''' </summary>
        Protected Function ShouldSerializeColumnScrolling() As Boolean
            Return Me._columnScrolling <> DayViewColumnScrolling.Default
        End Function

        ''' <summary>
        ''' Resets the <b>ColumnScrolling</b> to its default state.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetColumnScrolling()
            Me.ColumnScrolling = DayViewColumnScrolling.Default
        End Sub

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ColumnScrollingResolved() As DayViewColumnScrolling
            Get
                If Me._columnScrolling = DayViewColumnScrolling.Default Then
                    ' Default resolves to ColumnsAcrossGroups.
                    Return DayViewColumnScrolling.ColumnsAcrossGroups
                Else
                    Return Me._columnScrolling
                End If
            End Get
        End Property

#End Region ' ColumnScrolling

#Region "IsSelectingTimeSlots"

        ''' <summary>
        ''' Returns true if the user is in the process of selecting a range of time slots.
        ''' </summary>
        Public ReadOnly Property IsSelectingTimeSlots() As Boolean
            Get
                Return Me.selectingTimeSlots
            End Get

        End Property


#End Region ' IsSelectingTimeSlots

#Region "IsDraggingAppointments"

        ''' <summary>
        ''' Returns true if the user is in the process of dragging appointments.
        ''' </summary>
        Public ReadOnly Property IsDraggingAppointments() As Boolean
            Get
                ' This is true from the start of a drag until its drag data is cleared.
                Return Not Me._appointmentDragData Is Nothing
            End Get

        End Property

#End Region 'IsDraggingAppointments

#Region "EditAppearance"


        ''' <summary>
        ''' Set the EditAppearance properties of a object to customize the object's look.
        ''' For example, includes FontData.Name, FontData.SizeInPoints, ImageBackground Image.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        <LocalizedDescription("LD_UltraDayView_P_EditAppearance")> _
        <LocalizedCategory("LC_Appearance")> _
        Public Property EditAppearance() As AppearanceBase
            Get
                ' Make sure we don't fire spurious Resolve calls and do the appearance
                ' initialization only as needed.
                '
                If Me.editAppearanceHolder Is Nothing Then
                    Me.editAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.editAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me.editAppearanceHolder.Collection = Me.Appearances

                Return Me.editAppearanceHolder.Appearance

            End Get

            Set(ByVal Value As AppearanceBase)
                If Me.editAppearanceHolder Is Nothing OrElse Not Me.editAppearanceHolder.HasAppearance OrElse Value IsNot Me.editAppearanceHolder.Appearance Then
                    If Me.editAppearanceHolder Is Nothing Then
                        Me.editAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.editAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.editAppearanceHolder.Collection = Me.Appearances

                    Me.editAppearanceHolder.Appearance = Value

                    Me.Invalidate()

                    Me.NotifyPropChange(PropertyIds.EditAppearance)

                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the EditAppearance property has been set.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasEditAppearance() As Boolean
            Get
                Return Me.editAppearanceHolder IsNot Nothing AndAlso Me.editAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the EditAppearance property needs to be Serialized
        ''' </summary>
        Protected Function ShouldSerializeEditAppearance() As Boolean
            Return Me.HasEditAppearance AndAlso Me.editAppearanceHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Resets the <b>EditAppearance</b> to default state
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetEditAppearance()
            If Me.HasEditAppearance Then
                Me.editAppearanceHolder.Reset()
            End If
        End Sub
#End Region ' EditAppearance

#Region "EventManager"

        ''' <summary>
        ''' Returns the DayViewEventManager for this control. The EventManager is responsible for adding, removing, and managing the appointments in the control.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property EventManager() As DayViewEventManager
            Get
                ' The event manager is created on first access and reused after that.
                If Me._eventManager Is Nothing Then
                    Me._eventManager = New DayViewEventManager(Me)
                End If
                Return Me._eventManager
            End Get

        End Property

#End Region ' EventManager

#End Region ' Public/Hide Properties      

#Region "Internal Properties"

        ''' <summary>
        ''' Returns a read-only object which represents the current state of the <see cref="UltraDayView"/>.
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property CurrentState() As UltraDayViewState
            Get
                ' This state is a set of flags. IsInputKey matches it against KeyActionMappings,
                ' so each flag here decides which key mappings apply.
                Dim state As UltraDayViewState = UltraDayViewState.Default

                ' A pending edit counts as being in edit as well, so key mappings for the edit
                ' state already apply before the editor opens.
                If Me.InPlaceApptEditManager.EditInProgress OrElse Me.InPlaceApptEditManager.EditIsPending Then
                    state = state Or UltraDayViewState.AppointmentInEdit
                End If

                If Me.selectingTimeSlots Then
                    state = state Or UltraDayViewState.SelectingTimeSlots
                End If

                If Me._appointmentDragData IsNot Nothing Then
                    state = state Or UltraDayViewState.DraggingAppointments
                End If

                If Me._selectedTimeSlotRange IsNot Nothing Then
                    ' A range whose start or end date is DateTime.MinValue counts as no time slot
                    ' selection, so the flag is only set for a range with real dates.
                    If Me._selectedTimeSlotRange.StartDateTime.Date > DateTime.MinValue AndAlso Me._selectedTimeSlotRange.EndDateTime.Date > DateTime.MinValue Then
                        state = state Or UltraDayViewState.TimeSlotSelected
                    End If
                End If

                If Me.SelectedVisibleDays.Count <> 0 Then
                    state = state Or UltraDayViewState.VisibleDaySelected
                End If

                If Me.AppointmentResizeData.Resizing Then
                    state = state Or UltraDayViewState.ResizingAppointment
                End If

                If Me.CalendarInfo.SelectedAppointments.Count > 0 Then
                    state = state Or UltraDayViewState.AppointmentsSelected
                End If

                If Me.CalendarInfo.NextDayIsInMinMaxRange Then
                    state = state Or UltraDayViewState.NextDayIsInMinMaxRange
                End If

                If Me.CalendarInfo.PreviousDayIsInMinMaxRange Then
                    state = state Or UltraDayViewState.PreviousDayIsInMinMaxRange
                End If

                If Me._groupingStyle <> DayViewGroupingStyle.NoGrouping Then
                    state = state Or UltraDayViewState.Grouping

                    ' ActiveOwnerLocked is only reported together with Grouping. Without grouping
                    ' the flag stays clear whatever ActiveOwnerLocked returns.
                    If Me.ActiveOwnerLocked Then
                        state = state Or UltraDayViewState.ActiveOwnerLocked
                    End If
                End If

                If Me._autoAppointmentCreate Then
                    state = state Or UltraDayViewState.AutoAppointmentCreate
                End If

                Return state
            End Get
        End Property


        ''' <summary>
        ''' Returns/sets the Cursor for a control.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        <Browsable(False)> _
        Public Overrides Property Cursor() As Cursor
            Get
                Return MyBase.Cursor
            End Get

            Set(ByVal Value As Cursor)
                MyBase.Cursor = Value
            End Set
        End Property


#End Region ' Internal Properties

    End Class

#End Region ' UltraDayView Class

End Namespace
