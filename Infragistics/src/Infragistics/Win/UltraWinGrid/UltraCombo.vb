#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing.Design
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors

#End Region

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>
    ''' Combobox-like control that provides columnar dropdown and is integrated with the <see cref="UltraGrid"/>.
    ''' </summary>
    <ValueList.ValueListBindable(False), _
    ToolboxBitmap(GetType(Infragistics.Win.UltraWinGrid.UltraCombo)), _
    DefaultProperty("DisplayLayout"), _
    Designer("Infragistics.Win.UltraWinGrid.Design.UltraComboDesigner, Infragistics.Win.UltraWinGrid.v5.2.Design, Version=5.2.20052.31, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb"), _
    DefaultEvent("InitializeLayout")> _
    Partial Public Class UltraCombo
        Inherits UltraDropDownBase
        Implements IUltraLicensedComponent, IProvidesEmbeddableEditor

#Region "Constructor / Dispose"

        ''' <summary>
        ''' The typed Nothing fixes which constructor overload is called.
        ''' </summary>
        Public Sub New()
            Me.New(Nothing)
        End Sub

        ''' <summary>
        ''' This method overrides Dispose to make sure all components get disposed too.
        ''' </summary>
        ''' <param name="disposing">Flag indicating whether to release both managed and unmanaged resources or just unmanaged resources</param>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then

                'Unregister events
                If Me._internalEditor IsNot Nothing Then
                    CType(Me, IValueList).DeActivate(Me._internalEditor)
                End If

                If Me._license IsNot Nothing Then
                    Me._license.Dispose()
                    Me._license = Nothing
                End If

                If Me.dropDownControl IsNot Nothing Then
                    Me.dropDownControl.Dispose()
                    Me.dropDownControl = Nothing
                End If

                If Me.appearanceHolder IsNot Nothing Then
                    RemoveHandler Me.appearanceHolder.SubObjectPropChanged, AddressOf Me.SubObjectPropChangeHandler
                    Me.appearanceHolder.Reset()
                    Me.appearanceHolder = Nothing
                End If

                If Me.buttonAppearanceHolder IsNot Nothing Then
                    RemoveHandler Me.buttonAppearanceHolder.SubObjectPropChanged, AddressOf Me.SubObjectPropChangeHandler
                    Me.buttonAppearanceHolder.Reset()
                    Me.buttonAppearanceHolder = Nothing
                End If

                If Me._externalEditor IsNot Nothing Then
                    ' Detached before Dispose for the same reason: the detach routine ignores
                    ' disposed editors.
                    Me.DetachHandlersFromEditorButtonEvents(Me._externalEditor, False)
                    Me._externalEditor.Dispose()
                    Me._externalEditor = Nothing
                End If

                If Me._internalEditor IsNot Nothing Then
                    RemoveHandler Me._internalEditor.KeyDown, AddressOf Me.OnEditorKeyDown
                    RemoveHandler Me._internalEditor.KeyPress, AddressOf Me.OnEditorKeyPress
                    RemoveHandler Me._internalEditor.KeyUp, AddressOf Me.OnEditorKeyUp
                    RemoveHandler Me._internalEditor.ValueChanged, AddressOf Me.OnEditorValueChanged
                    RemoveHandler Me._internalEditor.AfterEnterEditMode, AddressOf Me.OnAfterEditorEnterEditMode
                    RemoveHandler Me._internalEditor.AfterExitEditMode, AddressOf Me.OnAfterEditorExitEditMode
                    RemoveHandler Me._internalEditor.BeforeExitEditMode, AddressOf Me.OnBeforeEditorExitEditMode
                    ' This must run before Dispose below. DetachHandlersFromEditorButtonEvents
                    ' skips an editor that is already disposed, so detaching afterwards would
                    ' leave these handlers attached.
                    Me.DetachHandlersFromEditorButtonEvents(Me._internalEditor, True)

                    Me._internalEditor.Dispose()
                    ' Once disposal has started, the InternalEditor getter will not build a new
                    ' editor, so later reads return Nothing.
                    Me._internalEditor = Nothing
                End If

                If Me._editorOwner IsNot Nothing Then
                    Me._editorOwner = Nothing
                End If
            End If

            ' The base class is disposed only after the editors, appearance holders and drop-down
            ' control owned here are released.
            MyBase.Dispose(disposing)

            'Setting the eventManager to nothing has the effect of making the entire object garbage.
            'Therefore we only really want to do this if disposing == true.
            '
            If disposing Then
                ' Cleared only on explicit disposal. Any later read of EventManager builds a fresh
                ' manager, because the getter creates one on demand.
                Me._eventManager = Nothing
            End If

        End Sub

#End Region

#Region "Control Properties"

        ''' <summary>
        ''' Determines whether the input key is handled
        ''' </summary>
        ''' <param name="keyData">The key to check</param>
        ''' <returns>True if the key is an input key</returns>
        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            ' In DropDown style, Tab and Shift+Tab are claimed as input keys. The control receives
            ' them as key events instead of losing them to focus navigation.
            If Me.DropDownStyle = UltraComboStyle.DropDown Then
                If keyData = Keys.Tab OrElse keyData = (Keys.Tab Or Keys.Shift) Then
                    Return True
                End If
            End If

            If Me.InternalEditor.IsInputKey(keyData) Then
                Return True
            End If

            ' Any key mapped to an action valid in the current state is also an input key, so
            ' mapped navigation keys are not consumed as dialog keys.
            Return Me.KeyActionMappings.IsKeyMapped(keyData, CInt(Me.CurrentState))
        End Function

        ''' <summary>
        ''' <see cref="Control.OnCreateControl" /> allows you to perform processing when a control is first created, but before it is shown.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The UltraCombo activates the ValueList on create.</p>
        ''' </remarks>
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()

            ' Registers this control as the value list of valueListOwner each time the control is
            ' created.
            CType(Me, IValueList).Activate(Me.valueListOwner)
        End Sub

        ''' <summary>
        ''' Raises the EnabledChanged event.
        ''' </summary>
        Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
            MyBase.OnEnabledChanged(e)

        End Sub

        ''' <summary>
        ''' <see cref="Control.OnEnter" /> is called when the control receives the input focus
        ''' </summary>
        ''' <param name="e">A <see cref="System.EventArgs"/> object that contains the event data.</param>
        Protected Overrides Sub OnEnter(ByVal e As EventArgs)

            ' Remembers the committed value. OnValidating later reports it as the last valid value
            ' when the typed text is not in the list.
            If Me.IsItemInList() Then
                Me.lastValidValue = Me.Value
            End If

            ' Set before the re-entry check, so ShouldEnterEditModeOnFocus treats focus as already
            ' entered even for a nested call.
            Me.hasOnEnterBeenCalled = True

            ' A nested OnEnter that starts while this one runs exits here and skips
            ' MyBase.OnEnter. Enter is then raised once, by the outer call's Finally.
            If Me.inOnEnterMethod Then
                Exit Sub
            End If

            Try
                Me.inOnEnterMethod = True

                ' Set while Tab passes through a UserControl (see OnEditorKeyDown). The combo then
                ' takes focus without starting edit mode.
                If Not Me.dontGiveFocusToTextBox Then

                    '*** Since we need to access the text box, dirty the 
                    '*** child elements to force the text box to get created
                    '
                    Me.SafeDirtyChildElements()

                    Me.ControlUIElement.VerifyChildElements(True)

                    ' If verification still left no child elements, Update repaints synchronously
                    ' before the editor element is looked up.
                    If Me.ControlUIElement.ChildElements.Count = 0 Then Me.Update()

                    Dim editorElement As EmbeddableUIElementBase = TryCast(Me.ControlUIElement.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
                    If editorElement IsNot Nothing AndAlso Not Me.InternalEditor.IsInEditMode Then
                        Me.InternalEditor.EnterEditMode(editorElement)
                        ' After a cancelled validation, the selection cached in
                        ' OnBeforeEditorExitEditMode is restored. The same part of the invalid
                        ' text is then selected again.
                        If Me.wasLastValidationCancelled AndAlso Me.InternalEditor.IsInEditMode AndAlso Me.InternalEditor.SupportsSelectableText Then
                            'restore selection so that only the part that was invalid is selected.
                            Me.InternalEditor.SelectionStart = Me.cachedSelStart
                            Me.InternalEditor.SelectionLength = Me.cachedSelLength
                        End If

                    ElseIf Me.wasLastValidationCancelled AndAlso Me.IsHandleCreated AndAlso Me.InternalEditor.CanFocus AndAlso Not Me.InternalEditor.Focused Then
                        'We were unable to enter edit mode. Post the focus request so that it
                        'is processed after the current focus change has completed.
                        Me.BeginInvoke(New MethodInvoker(AddressOf DelayedInvokeEditorFocus))
                    End If

                    ' The restore is tried once per cancelled validation. When
                    ' dontGiveFocusToTextBox is set this line is skipped, and the flag carries
                    ' over to the next OnEnter.
                    Me.wasLastValidationCancelled = False
                End If
            Finally
                ' Runs even if entering edit mode throws, so Enter is still raised and the guard
                ' is cleared. Enter handlers see the editor already in edit mode.
                MyBase.OnEnter(e)
                Me.inOnEnterMethod = False
            End Try
        End Sub

        ''' <summary>
        ''' Raises the FontChanged event.
        ''' </summary>
        ''' <param name="e">an EventArgs that contains the event data.</param>
        ''' <remarks>
        ''' <para class="body">This function marks the combos text area and action button element as dirty so that they will be repainted to reflect the change in font.</para>
        ''' </remarks>
        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            ' The height is set first, so the dirtied elements are laid out at the new size.
            MyBase.OnFontChanged(e)

            'Recalculate the ideal height
            Me.SetIdealHeight()

            Me.UIElement.DirtyChildElements(False)
        End Sub

        ''' <summary>
        ''' <see cref="OnGotFocus" /> is called when the control receives the input focus
        ''' </summary>
        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)

            ' Focus stays on the combo while Tab passes through a UserControl, so that the dialog
            ' key can still be processed.
            If Me.dontGiveFocusToTextBox Then Exit Sub

            ' Edit mode starts here only after OnEnter has run, when the direct parent is a
            ' UserControl, or when the permission check fails.
            If Not Me.ShouldEnterEditModeOnFocus Then Exit Sub

            ' To avoid a StackOverflow exception, don't get recursive calls to OnGotFocus
            '
            If Me.inOnLeaveMethod = True Then
                Exit Sub
            End If

            If Not Me.InternalEditor.IsInEditMode Then

                '*** Enter edit mode. We pass in the uielement from 
                '*** the ControlUIElement's children
                Dim ue As EmbeddableUIElementBase = TryCast(Me.ControlUIElement.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
                If Not ue Is Nothing Then
                    Me.InternalEditor.EnterEditMode(ue)
                End If
            Else
                If Me.InternalEditor.CanFocus AndAlso Not Me.InternalEditor.Focused Then
                    'Give the textbox the focus.
                    Me.InternalEditor.Focus()
                End If
            End If

            'Exit EditMode if the editor cannot be focused.

            If Me.InternalEditor.CanFocus AndAlso Not Me.InternalEditor.Focused Then
                ' If the editor could take focus but still has none, edit mode is left rather than
                ' kept without focus.
                Me.InternalEditor.ExitEditMode(True, True)
            End If

            'Dirty the element.
            If Not Me.element Is Nothing Then Me.element.DirtyChildElements()

        End Sub

        ''' <summary>
        ''' Raises the KeyPress event.
        ''' </summary>
        ''' <param name="e">A KeyPressEventArgs that contains the event data.</param>
        Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If e.Handled Then
                Exit Sub
            End If

            ' In DropDownList style, Textbox returns Nothing, so key presses raised on the combo
            ' itself are passed to the editor owner.
            If Me.DropDownStyle = UltraComboStyle.DropDownList Then
                Me.EditorOwner.RaiseKeyPress(e)
            End If
        End Sub

        ''' <summary>
        ''' Raises the KeyDown event.
        ''' </summary>
        ''' <param name="e">a KeyEventArgs that contains the event data</param>
        Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            MyBase.OnKeyDown(e)
            If e.Handled Then
                Exit Sub
            End If

            If Me.DropDownStyle = UltraComboStyle.DropDownList Then
                ' Only keys that IsInputKey accepts reach the editor owner. Other keys are left to
                ' normal dialog-key processing.
                If Me.IsInputKey(e.KeyData) Then
                    Me.EditorOwner.RaiseKeyDown(e)
                End If
            End If

        End Sub

        ''' <summary>
        ''' <see cref="OnLocationChanged" /> ensures that the open list is closed up and won't float all over the screen
        ''' </summary>
        Protected Overrides Sub OnLocationChanged(ByVal e As EventArgs)
            ' Close up the list
            Me.CloseUpList()

            ' The list is closed before LocationChanged is raised, so handlers already see it
            ' closed.
            MyBase.OnLocationChanged(e)

        End Sub

        ''' <summary>
        ''' <see cref="OnLeave" /> is called when the control looses the input focus
        ''' </summary>
        Protected Overrides Sub OnLeave(ByVal e As EventArgs)

            'We no longer want to skip the OnLeave event
            Me.hasOnEnterBeenCalled = False

            ' Re-entry guard. OnGotFocus also reads inOnLeaveMethod so it does not enter edit mode
            ' while focus is leaving.
            If Me.inOnLeaveMethod Then
                Exit Sub
            End If

            Me.inOnLeaveMethod = True

            Try

                ' Edit mode is left before MyBase.OnLeave raises Leave, so Leave handlers see the
                ' editor out of edit mode.
                If Not Me.InternalEditor Is Nothing AndAlso Me.InternalEditor.IsInEditMode Then
                    Me.InternalEditor.ExitEditMode(True, True)
                End If

                'And dirty all the componentes so they can 
                'repaint appropriately for the not-focused state
                Me.SafeDirtyChildElements()

                MyBase.OnLeave(e)
            Finally
                ' Cleared in Finally; otherwise an exception in a Leave handler would keep
                ' OnGotFocus exiting early from then on.
                Me.inOnLeaveMethod = False
            End Try

        End Sub

        ''' <summary>
        ''' Raises the LostFocus event.
        ''' </summary>
        ''' <param name="e">an EventArgs that contains the event data</param>
        ''' <remarks>
        ''' <para class="body">This function marks the combos text area element as dirty so that they will repaint to reflect the change in focus.</para>
        ''' </remarks>
        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            'Dirty the element only if it is not nothing.
            If Not Me.element Is Nothing Then Me.element.DirtyChildElements()

            MyBase.OnLostFocus(e)
        End Sub

        ''' <summary>
        ''' Raises the <see cref="OnResize"/> event
        ''' </summary>
        ''' <param name="eventArgs"><see cref="EventArgs"/> that contains the event data</param>
        ''' <remarks>
        ''' <para class="body">This ensures that the UIElement that represents the control is always sized to match the size of the control.</para>
        ''' </remarks>
        Protected Overrides Sub OnResize(ByVal eventArgs As EventArgs)
            ' Set the ideal height.
            Me.SetIdealHeight()
            ' With AutoSize, the height was just forced to IdealHeight, so a height set by the
            ' user is replaced before the base resize runs.
            MyBase.OnResize(eventArgs)

            'Resize the main UIElement
            Me.UIElement.Rect = New Rectangle(New Point(0, 0), Me.Size)

            'ensure that the Child Elements are sized correctly when we are resized
            Me.UIElement.VerifyChildElements(True)
        End Sub

        ''' <summary>
        ''' <see cref="Control.OnTextChanged" /> handles setting the display text
        ''' </summary>
        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            ' InitializeText and SelectedItemChangeHelper set this flag while writing the base
            ' text. TextChanged is then raised later, by FireTextChangedEventHelper, in the order
            ' each change requires.
            If Me.preventOnTextChanged Then Exit Sub

            Dim textBefore As String = Me.Text

            Try

                ' Cleared in Finally, so a throwing TextChanged handler cannot leave the flag set.
                Me.inTextChangedEvent = True

                MyBase.OnTextChanged(e)
            Finally
                Me.inTextChangedEvent = False
                Dim textAfter As String = Me.Text
            End Try

            Me.UIElement.DirtyChildElements()
        End Sub

        ''' <summary>
        ''' Gets or sets the text that is displayed in the combo.
        ''' </summary>
        Public Overrides Property Text() As String
            Get
                ' SelectedItemChangeHelper compares new text against Text. During InitializeText
                ' this returns the stored text rather than the editor's current edit text.
                ' Otherwise the typed text would be compared with itself and the change dropped.
                If Me.initializingText Then
                    Return MyBase.Text
                End If

                ' In DropDownList style, text without a selected item is hidden. Design mode
                ' always shows empty text.
                If Me.DropDownStyle = UltraComboStyle.DropDownList Then
                    If Me.DesignMode Then
                        Return String.Empty
                    End If
                    If CType(Me, IValueList).SelectedItemIndex < 0 Then
                        Return String.Empty
                    End If
                End If

                If Me.InternalEditor.IsInEditMode Then
                    Return Me.InternalEditor.CurrentEditText
                End If

                Return MyBase.Text
            End Get

            Set(ByVal value As String)

                ' Setting Text goes through the selection logic. A text that matches a display
                ' value therefore also selects that row and sets Value.
                Me.SelectedItemChangeHelper(ComboSelectedItemChangeContext.Text, value)

            End Set
        End Property

        ''' <summary>
        ''' Called when the control is being validated.
        ''' </summary>
        ''' <param name="e">CancelEventArgs whose property can be set to true to cancel the validation process.</param>
        ''' <remarks>
        ''' <para class="body">This implementation fires an <i>ItemNotInList</i> event if 
        ''' the control has been validated while the current text 
        ''' of the control does not correspond to an item in the list. If LimitToList is true
        ''' and the event handler leaves RetainFocus set, the control cancels validation.</para>
        ''' </remarks>
        Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
            ' If not in the list fire the item not in list event
            ' since we want to validate appropriately even if we
            ' are not going to set the data source value
            ' 
            If Not Me.IsItemInList Then

                ' Carries the value saved in OnEnter together with the current text, which may be
                ' typed text.
                Dim ive As Infragistics.Win.UltraWinEditors.ValidationErrorEventArgs = _
                    New Infragistics.Win.UltraWinEditors.ValidationErrorEventArgs(Me.lastValidValue, Me.Text)

                ' default to not beeping
                ive.Beep = False

                ' LimitToList only sets the default. An ItemNotInList handler may change
                ' RetainFocus before it is read below.
                If Me.LimitToList Then
                    ive.RetainFocus = True
                Else
                    ive.RetainFocus = False
                End If

                ' Raised only when a handler is attached. Without one, LimitToList alone decides
                ' whether validation is cancelled.
                Me.FireItemNotInList(ive)

                If ive.Beep Then
                    Beep()
                End If

                If ive.RetainFocus Then
                    e.Cancel = True
                End If

            End If

            ' The Validating event is not raised once validation has been cancelled here.
            If Not e.Cancel Then
                MyBase.OnValidating(e)
            End If

            'When validation is canceled, cache the state so that OnEnter
            'can restore the selection of the invalid text.
            Me.wasLastValidationCancelled = e.Cancel
            If e.Cancel Then
                ' Cleared so the next OnEnter or OnGotFocus puts focus back into the text box,
                ' where the invalid text can be selected again.
                Me.dontGiveFocusToTextBox = False
            End If
        End Sub

        ''' <summary>
        ''' Returns the main UIElement of the control.
        ''' </summary>
        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                Return Me.UIElement
            End Get
        End Property

        ''' <summary>
        ''' If RowSelector or related elements are hosting combo, this method ecapsulates getting the currentState from combo
        ''' </summary>
        ''' <returns>Current State of combo.</returns>
        Protected Friend Overrides Function GetCurrentState() As Long
            ' Same bits as CurrentState, returned as Long for hosting elements.
            Return CInt(Me.CurrentState)
        End Function

        ''' <summary>
        ''' If RowSelector or related elements are hosting combo, this method exposes the Combo's KeyActionMappings Collection
        ''' </summary>
        ''' <returns>KeyActionMappingBase Collection</returns>
        Protected Friend Overrides Function GetKeyActionMappings() As KeyActionMappingsBase
            Return Me.KeyActionMappings
        End Function

        ''' <summary>
        ''' All code that needs to know if we are initializing the layout
        ''' can ask this property which will ask the event manager
        ''' </summary>
        Protected Friend Overrides ReadOnly Property InInitializeLayout() As Boolean
            Get
                Return Me.EventManager.InProgress(ComboEventIds.InitializeLayout)
            End Get
        End Property

        ''' <summary>
        ''' All code that needs to know if an event is in progress can ask 
        ''' this method instead of manipulating bitmap internals of the 
        ''' eventmanager directly
        ''' </summary>
        ''' <param name="eventId">Event ID</param>
        ''' <returns>Boolean Value of InProgress</returns>
        Protected Friend Overrides Function IsEventInProgress(ByVal eventId As System.Enum) As Boolean
            Dim id As ComboEventIds = CType(eventId, ComboEventIds)
            Return Me.EventManager.InProgress(id)
        End Function

        ''' <summary>
        ''' Called when the active row changes.
        ''' </summary>
        ''' <param name="newActiveRow"></param>
        ''' <param name="scrollIntoView"></param>
        ''' <returns></returns>
        Protected Friend Overrides Function OnActiveRowChange(ByVal newActiveRow As UltraGridRow, ByVal scrollIntoView As Boolean) As Boolean

            ' A Nothing row is refused and leaves the active row unchanged. Clearing goes through
            ' OnActiveRowCleared instead.
            If newActiveRow Is Nothing Then
                Return False
            End If

            If Not Me.currentActiveRow Is Nothing Then
                Me.currentActiveRow.OnActiveStateChanged(False)
            End If

            Me.currentActiveRow = newActiveRow

            If Not Me.currentActiveRow Is Nothing Then
                Me.currentActiveRow.OnActiveStateChanged(True)
            End If

            ' Selecting by index returns early when that index is already selected. This stops
            ' active-row and selection changes from feeding back into each other.
            Me.lastIndex = Me.currentActiveRow.Index

            'Use the selected index to select the row based on the index
            Me.SelectedItemChangeHelper(ComboSelectedItemChangeContext.SelectedIndex, Me.lastIndex)

            Return True

        End Function

        ''' <summary>
        ''' Called when the active row cleared.
        ''' </summary>
        ''' <param name="update"></param>
        ''' <returns></returns>
        Protected Friend Overrides Function OnActiveRowCleared(ByVal update As Boolean) As Boolean

            ' Only the active-row reference is dropped. The selected row, text and value stay as
            ' they are.
            Me.currentActiveRow = Nothing

            Return True

        End Function

        ''' <summary>
        ''' Invoked when a property is changed on an object in the object model.
        ''' </summary>
        ''' <param name="propChange"></param>
        Protected Overrides Sub OnBasePropChanged(ByVal propChange As PropChangeInfo)

            Try

                ' A change to the control's own appearance can alter font, padding or image.
                ' Element sizes and the ideal height are recomputed before the change is passed
                ' on.
                If Me.HasAppearance AndAlso propChange.Source Is Me.appearanceHolder.RootAppearance Then
                    ' we want to recalc element sizes
                    Me.UIElement.DirtyChildElements(True)
                    Me.UIElement.VerifyChildElements(True)

                    'Recalculate ideal height
                    Me.SetIdealHeight()

                    ' pass on the change to subscribers (the control)
                    '
                    Me.NotifyPropChange(PropertyIds.Appearance, propChange)

                ElseIf Me.HasButtonAppearance AndAlso propChange.Source Is Me.buttonAppearanceHolder.RootAppearance Then

                    ' we want to dirty child elements
                    Me.UIElement.DirtyChildElements(True)
                    Me.UIElement.VerifyChildElements(True)

                    ' pass on the change to subscribers (the control)
                    '
                    Me.NotifyPropChange(PropertyIds.ButtonAppearance, propChange)

                ElseIf propChange.Source Is Me.DisplayLayout Then

                    ' If it is the base font that was changed then call OnBaseFontChanged
                    If propChange.FindPropId(AppearancePropIds.FontData) IsNot Nothing Then
                        ' reinitialize the caption height, if necessary
                        Me.DisplayLayout.ClearCachedCaptionHeight()

                        ' Runs after the cached caption height is cleared, so no height measured
                        ' with the old font is reused.
                        Me.DisplayLayout.OnBaseFontChanged()

                        'Dirty the GridElement.
                        Me.DisplayLayout.DirtyGridElement()

                        'Recalculate ideal height
                        Me.SetIdealHeight()

                    Else
                        Dim id As PropertyIds
                        id = CType(propChange.PropId, PropertyIds)
                        Select Case id
                            Case PropertyIds.Appearance, PropertyIds.CaptionAppearance
                                Dim needUIElementRecreate As Boolean
                                needUIElementRecreate = True
                                ' A change with no nested trigger gets the same caption-height and
                                ' base-font refresh as a font change.
                                If propChange.Trigger Is Nothing Then
                                    Me.DisplayLayout.ClearCachedCaptionHeight()
                                    Me.DisplayLayout.OnBaseFontChanged()
                                End If

                                'An AlphaLevel change only needs a repaint
                                If propChange.FindPropId(AppearancePropIds.AlphaLevel) IsNot Nothing Then
                                    needUIElementRecreate = False
                                End If
                                If needUIElementRecreate Then
                                    'Dirty the GridElement.
                                    Me.DisplayLayout.DirtyGridElement(False)
                                Else
                                    Me.Invalidate()
                                End If

                            Case PropertyIds.AlphaBlendEnabled, PropertyIds.RowConnectorStyle, PropertyIds.RowConnectorColor
                                Dim needUIElementRecreate As Boolean
                                needUIElementRecreate = True
                                'An AlphaLevel change only needs a repaint
                                If propChange.FindPropId(AppearancePropIds.AlphaLevel) IsNot Nothing Then
                                    needUIElementRecreate = False
                                End If
                                'Dirty the GridElement.
                                If needUIElementRecreate Then
                                    Me.DisplayLayout.DirtyGridElement(False)
                                Else
                                    Me.Invalidate()
                                End If

                            Case PropertyIds.Caption
                                'Dirty the GridElement.
                                Me.DisplayLayout.DirtyGridElement()

                            Case PropertyIds.BorderStyle
                                'Dirty the GridElement.
                                Me.DisplayLayout.DirtyGridElement()

                            Case PropertyIds.ColScrollRegions, PropertyIds.RowScrollRegions

                                ' Hiding, scrollbar and removal changes alter the region layout,
                                ' so the grid element is rebuilt. Any other region change only
                                ' needs a repaint.
                                If propChange.FindPropId(PropertyIds.Hidden) IsNot Nothing OrElse _
                                  propChange.FindPropId(PropertyIds.Scrollbar) IsNot Nothing OrElse _
                                  propChange.FindPropId(PropertyIds.Remove) IsNot Nothing Then
                                    Me.DisplayLayout.DirtyGridElement()
                                Else
                                    Me.Invalidate()
                                End If

                            Case PropertyIds.Scrollbars
                                ' Dirty the display layout row scroll region style.
                                Me.DisplayLayout.UIElement.DirtyChildElements()
                        End Select
                    End If

                End If

            Finally
                ' pass the buck to the base implementation
                '
                MyBase.OnBasePropChanged(propChange)
            End Try
        End Sub

        ''' <summary>
        ''' Called when a property of the control has changed.
        ''' </summary>
        ''' <param name="e"></param>
        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            ' Are we in init
            If Not Me.Initializing Then
                ' The TypeOf test keeps PropId values of other enum types from being cast to
                ' PropertyIds.
                If e.ChangeInfo IsNot Nothing AndAlso TypeOf (e.ChangeInfo.PropId) Is PropertyIds AndAlso PropertyIds.Appearance = CType(e.ChangeInfo.PropId, PropertyIds) Then
                    ' We want to recalc element sizes
                    Me.UIElement.DirtyChildElements(True)
                    Me.UIElement.VerifyChildElements(True)

                    'Recalculate ideal height
                    Me.SetIdealHeight()
                End If

                Me.UIElement.DirtyChildElements()
            End If

            ' The base handling runs even during initialization; only the element refresh is
            ' skipped.
            MyBase.OnPropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Handles the <b>OnSelectingNextControl</b> event of UltraGridBase.
        ''' </summary>
        Protected Friend Overrides Sub OnSelectingNextControl()
            If Me.IsDroppedDown Then
                Me.CloseUpList()
            End If
        End Sub

        ''' <summary>
        ''' Overridden. Called when a valid key has been pressed
        ''' </summary>
        ''' <param name="actionCode">Actioncode to process</param>
        ''' <param name="shiftKeyDown">If True, shift key is down</param>
        ''' <param name="ctlKeyDown">If true, ctrl key is down</param>
        ''' <returns>True if key was handled</returns>
        Protected Friend Overrides Function PerformKeyAction(ByVal actionCode As System.Enum, ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
            ' Key-driven actions pass True, so they are checked against the user's
            ' KeyActionMappings.
            Return Me.PerformAction(CType(actionCode, UltraComboAction), shiftKeyDown, ctlKeyDown, True)
        End Function

#End Region ' Control Properties

#Region "Properties"

#Region "Appearance"

        ''' <summary>
        ''' The <b>Appearance</b> object is used to set the appearance settings for the control.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), LocalizedDescription("LD_UltraCombo_P_Appearance"), LocalizedCategory("LC_Appearance")> _
        Public Property Appearance() As AppearanceBase
            Get

                If Me.appearanceHolder Is Nothing Then
                    Me.appearanceHolder = New AppearanceHolder()
                    ' The handler added with each new holder is removed again in Dispose.
                    AddHandler Me.appearanceHolder.SubObjectPropChanged, AddressOf Me.SubObjectPropChangeHandler
                End If

                If Not Me.DisplayLayout Is Nothing Then
                    ' The collection is reassigned on every read, so the appearance resolves
                    ' against the current DisplayLayout.Appearances.
                    Me.appearanceHolder.Collection = DisplayLayout.Appearances
                End If

                Return Me.appearanceHolder.Appearance
            End Get

            Set(ByVal Value As AppearanceBase)
                ' Assigning the same appearance again is skipped and raises no change
                ' notification.
                If Me.appearanceHolder Is Nothing OrElse Not Me.appearanceHolder.HasAppearance OrElse Value IsNot Me.appearanceHolder.Appearance Then

                    If Me.appearanceHolder Is Nothing Then
                        Me.appearanceHolder = New AppearanceHolder()
                        AddHandler Me.appearanceHolder.SubObjectPropChanged, AddressOf Me.SubObjectPropChangeHandler
                    End If

                    If Not Me.DisplayLayout Is Nothing Then
                        Me.appearanceHolder.Collection = DisplayLayout.Appearances
                    End If

                    Me.appearanceHolder.Appearance = Value

                    ' Notify listeners
                    '
                    Me.NotifyPropChange(PropertyIds.Appearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the Appearance property has been set.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                Return (Not Me.appearanceHolder Is Nothing) AndAlso Me.appearanceHolder.HasAppearance
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Friend Function ShouldSerializeAppearance() As Boolean
            ' HasAppearance is tested first because reading Appearance would create a holder as a
            ' side effect.
            Return Me.HasAppearance AndAlso Me.Appearance.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the Appearance property to its default value.
        ''' </summary>
        Public Sub ResetAppearance()
            If Me.HasAppearance Then
                Me.appearanceHolder.Reset()

                ' Notify listeners
                '
                Me.NotifyPropChange(PropertyIds.Appearance)
            End If
        End Sub

#End Region ' Appearance

#Region "AutoEdit"

        ''' <summary>
        ''' Indicates whether automatic editing is turned on or off.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraCombo_P_AutoEdit")> _
        Public Property AutoEdit() As Boolean
            Get
                Return Me._autoEdit
            End Get
            Set(ByVal Value As Boolean)
                If Me._autoEdit <> Value Then
                    Me._autoEdit = Value

                    Me.NotifyPropChange(PropertyIds.AutoEdit)
                End If

            End Set
        End Property

        Protected Function ShouldSerializeAutoEdit() As Boolean
            ' Serialized only when False, so True is treated as the default, matching
            ' ResetAutoEdit.
            Return Not Me._autoEdit
        End Function

        ''' <summary>
        ''' Resets the AutoEdit property to its default value.
        ''' </summary>
        Public Sub ResetAutoEdit()
            Me.AutoEdit = True
        End Sub

#End Region ' AutoEdit

#Region "AutoSize"

        ''' <summary>
        ''' Determines if the combo should resize itself to match the size for the current font.
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">When set to true the combo sizes its height to fit the current font,
        ''' the padding, the border style and any image of its appearance.</para>
        ''' </remarks>
        <LocalizedDescription("LD_UltraCombo_P_AutoSize"), LocalizedCategory("LC_Behavior")> _
        Public Shadows Property AutoSize() As Boolean
            Get
                Return Me._autoSize
            End Get
            Set(ByVal Value As Boolean)
                If Value <> Me._autoSize Then
                    Me._autoSize = Value

                    ' Set the ideal height if the autosize is set to true
                    '
                    If Me._autoSize Then Me.SetIdealHeight()

                    Me.NotifyPropChange(PropertyIds.AutoSize)
                End If

            End Set
        End Property

        Protected Friend Function ShouldSerializeAutoSize() As Boolean
            ' Serialized only when False, so True is treated as the default, matching
            ' ResetAutoSize.
            Return Not Me._autoSize
        End Function

        ''' <summary>
        ''' Resets the AutoSize property to its default value.
        ''' </summary>
        Public Function ResetAutoSize() As Boolean
            ' Returns the value after the reset, which is True.
            Me.AutoSize = True
            Return Me.AutoSize
        End Function

#End Region ' AutoSize

#Region "BorderStyle"

        ''' <summary>
        ''' Specifies the border style for a UltraMaskedEdit element.
        ''' </summary>
        <LocalizedDescription("LD_UltraCombo_P_BorderStyle"), LocalizedCategory("LC_Appearance")> _
        Public Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me._borderStyle
            End Get
            Set(ByVal Value As UIElementBorderStyle)
                ' Undefined values are rejected before they are compared or stored.
                If Not System.Enum.IsDefined(GetType(UIElementBorderStyle), Value) Then
                    Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LER_Exception_307"), CInt(Value), GetType(UIElementBorderStyle))
                End If

                If Value <> Me._borderStyle Then
                    Me._borderStyle = Value

                    ' Border widths are part of IdealHeight, so the height is recalculated.
                    Me.SetIdealHeight()

                    'Dirty the ui element
                    If (Not Me.UIElement Is Nothing) Then
                        Me.UIElement.DirtyChildElements()
                    End If

                    Me.NotifyPropChange(PropertyIds.BorderStyle)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializeBorderStyle() As Boolean
            Return UIElementBorderStyle.Default <> Me._borderStyle
        End Function

        ''' <summary>
        ''' Resets the BorderStyle property to its default value.
        ''' </summary>
        Public Sub ResetBorderStyle()
            Me.BorderStyle = UIElementBorderStyle.Default
        End Sub

        ''' <summary>
        ''' Returns the resolved border style. A default border style
        ''' is resolved to UIElementBorderStyle.Inset.
        ''' </summary>
        Friend ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
            Get
                ' IdealHeight measures borders with this resolved style, so Default is sized as
                ' Inset.
                If (Me._borderStyle = UIElementBorderStyle.Default) Then
                    Return UIElementBorderStyle.Inset
                End If

                Return Me._borderStyle
            End Get
        End Property

#End Region ' BorderStyle

#Region "ButtonAppearance"

        ''' <summary>
        ''' The <b>ButtonAppearance</b> object is used to set the appearance settings for the button. 
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraCombo_P_ButtonAppearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property ButtonAppearance() As AppearanceBase
            Get

                If Me.buttonAppearanceHolder Is Nothing Then
                    Me.buttonAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.buttonAppearanceHolder.SubObjectPropChanged, AddressOf Me.SubObjectPropChangeHandler
                End If

                If Not Me.DisplayLayout Is Nothing Then
                    Me.buttonAppearanceHolder.Collection = DisplayLayout.Appearances
                End If

                Return Me.buttonAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                If Me.buttonAppearanceHolder Is Nothing OrElse Not Me.buttonAppearanceHolder.HasAppearance OrElse Value IsNot Me.buttonAppearanceHolder.Appearance Then

                    If Me.buttonAppearanceHolder Is Nothing Then
                        Me.buttonAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.buttonAppearanceHolder.SubObjectPropChanged, AddressOf Me.SubObjectPropChangeHandler
                    End If

                    If Not Me.DisplayLayout Is Nothing Then
                        Me.buttonAppearanceHolder.Collection = DisplayLayout.Appearances
                    End If

                    Me.buttonAppearanceHolder.Appearance = Value

                    ' Notify listeners
                    '
                    Me.NotifyPropChange(PropertyIds.ButtonAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the ButtonAppearance property has been set.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasButtonAppearance() As Boolean
            Get
                Return Not Me.buttonAppearanceHolder Is Nothing AndAlso Me.buttonAppearanceHolder.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeButtonAppearance() As Boolean
            Return Me.HasButtonAppearance AndAlso Me.ButtonAppearance.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the ButtonAppearance property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetButtonAppearance()
            If Me.HasButtonAppearance Then
                Me.buttonAppearanceHolder.Reset()

                ' Notify listeners
                '
                Me.NotifyPropChange(PropertyIds.ButtonAppearance)
            End If
        End Sub

#End Region ' ButtonAppearance

#Region "CurrentState"

        ''' <summary>
        ''' Returns the state of the combo for use in the KeyActionMappings.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property CurrentState() As UltraComboState
            Get
                ' Bit 1 means the list is dropped down, bit 2 an active row exists, bit 4 the
                ' style is not DropDownList. Example: an open DropDown-style combo with an active
                ' row gives 1 Or 2 Or 4 = 7.
                Dim s As Long = 0
                If Not Me.ActiveRow Is Nothing Then
                    s = s Or 2L
                End If

                If Me.IsDroppedDown Then
                    s = s Or 1L
                End If
                If Me.DropDownStyle <> UltraComboStyle.DropDownList Then
                    s = s Or 4L
                End If

                ' The bits are cast straight to UltraComboState. They must stay aligned with the
                ' values that KeyActionMappings test against.
                Return CType(CInt(s), UltraComboState)
            End Get

        End Property

#End Region ' CurrentState

#Region "DisplayStyle"

        ''' <summary>
        ''' Determines the display style used to paint the combo's elements.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LDR_UltraCombo_P_DisplayMode")> _
        Public Property DisplayStyle() As EmbeddableElementDisplayStyle
            Get
                Return Me._displayStyle
            End Get

            Set(ByVal Value As EmbeddableElementDisplayStyle)
                If Value <> Me._displayStyle Then

                    Me._displayStyle = Value

                    ' we need to reset the ideal height
                    '
                    If Not Me.UIElement Is Nothing Then
                        ' The display style changes the element metrics, so the height is
                        ' recalculated once the element exists.
                        Me.SetIdealHeight()
                        Me.UIElement.DirtyChildElements()
                    End If

                    Me.NotifyPropChange(Infragistics.Win.UltraWinMaskedEdit.PropertyIds.DisplayStyle)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeDisplayStyle() As Boolean
            Return EmbeddableElementDisplayStyle.Standard <> Me._displayStyle
        End Function

        ''' <summary>
        ''' Resets the DisplayStyle property to its default value.
        ''' </summary>
        Public Sub ResetDisplayStyle()
            Me.DisplayStyle = EmbeddableElementDisplayStyle.Standard
        End Sub

#End Region ' DisplayStyle

#Region "DropDownStyle"

        <LocalizedDescription("LD_UltraCombo_P_DropDownStyle")> _
        <System.ComponentModel.DefaultValue(Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDown)> _
        <LocalizedCategory("LC_Appearance")> _
        Public Property DropDownStyle() As UltraComboStyle
            Get
                Return Me._dropDownStyle
            End Get
            Set(ByVal Value As UltraComboStyle)
                If Value <> Me._dropDownStyle Then
                    If Not [Enum].IsDefined(GetType(UltraComboStyle), Value) Then
                        Throw New ArgumentException(SR.GetString("LE_ArgumentException_270"))
                    End If

                    Me._dropDownStyle = Value

                    ' Child elements are dirtied so they are rebuilt for the new style.
                    Me.UIElement.DirtyChildElements()

                    Me.NotifyPropChange(PropertyIds.DropDownStyle)
                End If
            End Set
        End Property

#End Region ' DropDownStyle

#Region "EventManager"

        ''' <summary>
        ''' The EventManager object
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property EventManager() As ComboEventManager
            Get
                ' Created on demand. Dispose clears the reference, and a later read creates a new
                ' manager.
                If Me._eventManager Is Nothing Then
                    Me._eventManager = New ComboEventManager(Me)
                End If
                Return Me._eventManager
            End Get
        End Property

#End Region ' EventManager

#Region "KeyActionMappings"

        ''' <summary>
        ''' Gets the key mapping table used to assign action to keystrokes.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property KeyActionMappings() As ComboKeyActionMappings
            Get
                If Me._keyActionMappings Is Nothing Then
                    Me._keyActionMappings = New ComboKeyActionMappings()
                End If

                Return Me._keyActionMappings
            End Get
        End Property

#End Region ' KeyActionMapppings

#Region "Padding"

        ''' <summary>
        ''' Padding between the Selected Item and the borders
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">Padding specifies the space between the text and the borders.
        ''' </para>
        ''' <para class="body">If padding is changed combo will automatically recalculate its ideal height.
        ''' </para>
        ''' </remarks>
        <LocalizedDescription("LD_UltraCombo_P_Padding"), LocalizedCategory("LC_Appearance")> _
        Public Shadows Property Padding() As System.Drawing.Size
            Get
                Return Me._padding
            End Get

            Set(ByVal Value As System.Drawing.Size)
                If Value <> Me._padding Then
                    ' Negative width or height is rejected. In IdealHeight the padding height
                    ' counts twice, once at the top and once at the bottom.
                    If (Value.Width < 0) OrElse (Value.Height < 0) Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LER_Exception_326"), Value, SR.GetString("LER_Exception_327"))
                    End If

                    Me._padding = Value

                    Me.SetIdealHeight()
                    Me.NotifyPropChange(PropertyIds.Padding)
                End If

            End Set
        End Property

        Protected Function ShouldSerializePadding() As Boolean
            ' Serialized unless both dimensions equal DEFAULT_PADDING, which is 1.
            Return Not ((DEFAULT_PADDING = Me._padding.Width) AndAlso (DEFAULT_PADDING = Me._padding.Height))
        End Function

        ''' <summary>
        ''' Resets the padding property to its default value.
        ''' </summary>
        Public Sub ResetPadding()
            Me.Padding = New System.Drawing.Size(DEFAULT_PADDING, DEFAULT_PADDING)
        End Sub

#End Region ' Padding

#Region "ReadOnly"

        ''' <summary>
        ''' Overridden. Determines if the control is presently a read-only
        ''' element.
        ''' </summary>
        Protected Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return Me.[ReadOnly]
            End Get
        End Property

        ''' <summary>
        ''' Determines if the control is presently a read-only element 
        ''' </summary>
        Public Property [ReadOnly]() As Boolean
            Get
                Return Me._isReadOnly
            End Get

            Set(ByVal Value As Boolean)
                If Value <> Me._isReadOnly Then
                    Me._isReadOnly = Value

                    ' The repaint picks up the back color that ResolveAppearanceInternal chooses
                    ' for the read-only state.
                    Me.SafeDirtyChildElements()

                    Me.NotifyPropChange(PropertyIds.[ReadOnly])
                End If
            End Set
        End Property

        Protected Function ShouldSerializeReadOnly() As Boolean
            Return Me._isReadOnly
        End Function

        ''' <summary>
        ''' Resets the read only property to its default value.
        ''' </summary>
        Public Sub ResetReadOnly()
            Me.[ReadOnly] = False
        End Sub

#End Region ' ReadOnly

#Region "TextBox"

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Textbox() As System.Windows.Forms.TextBox
            Get
                'return null in the cases when 1. the combo style is set to dropdown list, 2. at design-time 

                If Me._dropDownStyle = UltraComboStyle.DropDownList OrElse Me.DesignMode Then
                    Return Nothing
                End If

                ' Once disposal has started, InternalEditor would return Nothing, so no text box
                ' is exposed.
                If Me.IsDisposed OrElse Me.Disposing Then
                    Return Nothing
                End If

                Return Me.InternalEditor.TextBox

            End Get
        End Property

#End Region

#Region "UIElement"

        ''' <summary>
        ''' Provides read-only access to the main UIElement of the control.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property UIElement() As UltraComboUIElement
            Get
                If Me.element Is Nothing Then
                    Me.element = New UltraComboUIElement(Me)
                End If

                Return Me.element
            End Get
        End Property

#End Region ' UIElement

#Region "Value"

        ''' <summary>
        ''' Sets or retrieves the current value.
        ''' </summary>
        <Bindable(True), Browsable(False), DefaultValue(CType(Nothing, String)), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Value() As Object
            Get
                ' At design time there is no selection, so the stored text is returned as the
                ' value.
                If Me.DesignMode Then
                    Return MyBase.Text
                End If
                ' The value is kept in editor form and converted on every read through the data
                ' filter, from editor to owner.
                Return Me.InternalEditor.GetDataFilteredDestinationValue(Me.selectedValue, ConversionDirection.EditorToOwner, Me.EditorOwner, Me)
            End Get
            Set(ByVal Value As Object)
                ' The setter converts the value from owner to editor form and then updates row and
                ' text in SelectedItemChangeHelper.
                Me.SelectedItemChangeHelper(ComboSelectedItemChangeContext.Value, Value)

            End Set
        End Property

#End Region ' Value

#Region "Data Filter"

        ''' <summary>
        ''' Specifies a custom <see cref="IEditorDataFilter"/> to allow consumers to customize data conversions.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DefaultValue(CType(Nothing, String))> _
        Public Property DataFilter() As IEditorDataFilter
            Get
                Dim df As IEditorDataFilter = Me.InternalEditor.DataFilter
                Return df
            End Get
            Set(ByVal Value As IEditorDataFilter)

                Me.InternalEditor.DataFilter = Value
                ' Set on both editors so conversions match whether the combo is used directly or
                ' its external editor is hosted elsewhere. This creates the external editor if it
                ' does not exist yet.
                Me.ExternalEditor.DataFilter = Value
            End Set
        End Property

#End Region ' Property 'DataFilter'

#Region "CharacterCasing"

        <LocalizedDescription("LD_UltraCombo_P_CharacterCasing"), LocalizedCategory("LC_Behavior")> _
        Public Property CharacterCasing() As System.Windows.Forms.CharacterCasing
            Get
                Return Me._characterCasing
            End Get
            Set(ByVal Value As System.Windows.Forms.CharacterCasing)
                If Me._characterCasing <> Value Then
                    If Not [Enum].IsDefined(GetType(System.Windows.Forms.CharacterCasing), Value) Then
                        Throw New InvalidEnumArgumentException("CharacterCasing")
                    End If
                    Me._characterCasing = Value

                    ' Notify listeners
                    '
                    Me.NotifyPropChange(PropertyIds.CharacterCasing)
                End If
            End Set

        End Property

#End Region

#Region "ButtonsLeft"

        <MergableProperty(False), LocalizedDescription("LD_UltraCombo_P_ButtonsLeft"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property ButtonsLeft() As Infragistics.Win.UltraWinEditors.EditorButtonsCollection
            Get
                Dim editor As UltraGridComboEditor = Me.InternalEditor

                Return If(editor Is Nothing, Nothing, editor.ButtonsLeft)
            End Get
        End Property

        Protected Function ShouldSerializeButtonsLeft() As Boolean
            ' The field is tested first, so a serialization check never creates the editor.
            Return Me._internalEditor IsNot Nothing AndAlso Me.InternalEditor.ButtonsLeft.Count > 0
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetButtonsLeft()
            ' The field is tested first, so resetting never creates the editor.
            If Me._internalEditor IsNot Nothing Then
                Me.InternalEditor.ButtonsLeft.Clear()
            End If
        End Sub

#End Region ' ButtonsLeft

#Region "ButtonsRight"

        <LocalizedDescription("LD_UltraCombo_P_ButtonsRight"), MergableProperty(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property ButtonsRight() As Infragistics.Win.UltraWinEditors.EditorButtonsCollection
            Get
                Dim editor As UltraGridComboEditor = Me.InternalEditor

                Return If(editor Is Nothing, Nothing, editor.ButtonsRight)
            End Get
        End Property

        Protected Function ShouldSerializeButtonsRight() As Boolean
            Return Me._internalEditor IsNot Nothing AndAlso Me.InternalEditor.ButtonsRight.Count > 0
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetButtonsRight()
            If Me._internalEditor IsNot Nothing Then
                Me.InternalEditor.ButtonsRight.Clear()
            End If
        End Sub

#End Region ' ButtonsRight

        Friend ReadOnly Property AllActionsMappings() As ComboKeyActionMappings
            Get
                If Me._allActionsMappings Is Nothing Then

                    Me._allActionsMappings = New ComboKeyActionMappings()
                    ' Holds every action, so PerformAction called from code is checked against all
                    ' actions rather than the user's key mappings.
                    Me._allActionsMappings.InternalLoadAllActions()

                End If

                Return Me._allActionsMappings
            End Get

        End Property

        Protected Friend Overrides ReadOnly Property ControlForGridDisplay() As System.Windows.Forms.Control
            Get
                If Me.dropDownControl Is Nothing Then
                    ' Created on first use and disposed in Dispose.
                    Me.dropDownControl = New ComboDropDownControl(Me)

                End If

                Return Me.dropDownControl
            End Get
        End Property

#End Region ' Properties

#Region "Private/Internal Properties"

        ''' <summary>
        ''' Returns the height that will be needed for the UltraCombo based on the current preferences.
        ''' </summary>
        Private ReadOnly Property IdealHeight() As Integer
            Get
                ' get the font to use
                Dim font As System.Drawing.Font = Me.Font
                Dim fontToDispose As System.Drawing.Font = Nothing

                ' Since we are sizing to fit the text make sure
                ' we resolve the fontData member of the appearance
                ' to get the proper font and height
                '
                If Me.HasAppearance AndAlso Me.Appearance.HasFontData Then
                    ' This font exists only for measuring and is disposed at the end. The
                    ' control's own Font is never disposed.
                    fontToDispose = Me.Appearance.CreateFont(font)

                    If Not fontToDispose Is Nothing Then
                        font = fontToDispose
                    End If
                End If

                ' Include image size in height calculation
                Dim ImageHeight As Integer = 0
                Dim img As Image = Nothing
                If Me.HasAppearance Then
                    img = Me.Appearance.GetImage(Me.ImageList)
                End If

                If Not (img Is Nothing) Then
                    ' The image keeps two extra pixels of room.
                    ImageHeight = img.Height + 2
                End If

                ' The cached Graphics must be handed back through ReleaseCachedGraphics below.
                Dim g As Graphics = DrawUtility.GetCachedGraphics(Me)
                ' "Wj" contains both a tall capital and a descender, so the measured height covers
                ' a full line of text.
                Dim newHeight As Integer = DrawUtility.MeasureString(g, "Wj", font).ToSize().Height

                ' add in the padding
                '
                newHeight += 2 + Me._padding.Height * 2

                'Use the Max so that the text doesn't get cut off
                newHeight = Math.Max(newHeight, ImageHeight)

                ' Example: text measuring 13 px with padding 1 gives 13 + 2 + 2 = 17. A 16 px
                ' image raises it to 18, and 2 px borders top and bottom make 22.
                Dim borderWidths As UIElementBorderWidths = DrawUtility.CalculateBorderWidths(Me.BorderStyleResolved, Border3DSide.All, Me.UIElement)
                newHeight += borderWidths.Bottom + borderWidths.Top

                ' dispose of the font
                '
                If fontToDispose IsNot Nothing Then
                    fontToDispose.Dispose()
                End If

                ' release the graphics object
                '
                DrawUtility.ReleaseCachedGraphics(g)

                Return newHeight
            End Get
        End Property

        Friend ReadOnly Property TextHeight() As Integer
            Get

                ' resolve appearance requested props
                '
                Dim data As New AppearanceData()
                Dim flags As AppearancePropFlags = AppearancePropFlags.FontData
                ' Only FontData is requested, so only the font part of the appearance is resolved.
                Me.ResolveAppearance(data, flags)

                Dim font As System.Drawing.Font = Me.Font
                Dim fontToDispose As System.Drawing.Font = Nothing
                ' When CreateFont returns Nothing, the control's Font is measured instead.
                fontToDispose = data.CreateFont(Me.Font)
                If fontToDispose IsNot Nothing Then
                    font = fontToDispose
                End If

                'Returns the font height
                Dim height As Integer = font.Height

                ' dispose the temp font
                '
                If fontToDispose IsNot Nothing Then
                    fontToDispose.Dispose()
                End If
                fontToDispose = Nothing

                Return height

            End Get
        End Property

        ''' <summary>
        ''' Overridden. Returns the default size of the control.
        ''' </summary>
        Protected Overrides ReadOnly Property DefaultSize() As Size
            Get
                Return New System.Drawing.Size(100, 21)
            End Get

        End Property

#End Region ' Private/Internal Properties

#Region "MaxLength"

        <DefaultValue(32767), LocalizedDescription("LD_UltraCombo_P_MaxLength"), LocalizedCategory("LC_Behavior")> _
        Public Property MaxLength() As Integer
            Get
                Return Me._maxLength
            End Get
            Set(ByVal Value As Integer)
                If Value <> Me._maxLength Then
                    ' Negative lengths are rejected. The open text box gets the new limit directly
                    ' only while editing.
                    If Value < 0 Then
                        Throw New ArgumentException(SR.GetString("LER_UltraCombo_MaxLength_Exception"), "MaxLength")
                    End If

                    Me._maxLength = Value

                    Me.NotifyPropChange(PropertyIds.MaxLength)

                    If Me._internalEditor IsNot Nothing AndAlso Me._internalEditor.IsInEditMode Then
                        Me._internalEditor.TextBox.MaxLength = Value
                    End If

                End If
            End Set
        End Property

#End Region ' MaxLength

#Region "LimitToList"

        ''' <summary>
        ''' Indicates whether a combo allows arbitrary input or if the current text must match
        ''' one of the items in the underlying list. The default is false which allows arbitrary input.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), DefaultValue(False), LocalizedDescription("LD_UltraCombo_P_LimitToList")> _
        Public Property LimitToList() As Boolean
            Get
                Return Me._limitToList
            End Get
            Set(ByVal Value As Boolean)
                If Value <> Me._limitToList Then
                    Me._limitToList = Value

                    ' Notify listeners
                    '
                    Me.NotifyPropChange(PropertyIds.LimitToList)
                End If
            End Set
        End Property

#End Region ' LimitToList

#Region "SyncWithCurrencyManager"

        ''' <summary>
        ''' Determines whether the selected row is kept in sync with the binding manager of the underlying list.
        ''' </summary>
        <DefaultValue(False)> _
        Public Property SyncWithCurrencyManager() As Boolean
            Get
                Return Me._syncWithCurrencyManager
            End Get
            Set(ByVal Value As Boolean)
                ' Takes effect at the next selection change; nothing is synchronized when the
                ' property is assigned.
                Me._syncWithCurrencyManager = Value

            End Set
        End Property

#End Region ' SyncWithCurrencyManager

#Region "Public Methods"

        ''' <summary>
        ''' Toggles the dropdown state of the editor in the combo object.
        ''' </summary>
        Public Sub ToggleDropdown()
            If Me.IsDroppedDown Then
                Me.CloseUpList()
            Else
                Me.DropDownList()
            End If

        End Sub

        Friend Sub CloseUpList()
            ' CloseUp is only issued while the editor is in edit mode.
            If Not Me.InternalEditor.IsInEditMode Then
                Exit Sub
            End If
            Me.InternalEditor.CloseUp()
        End Sub

        Friend Sub DropDownList()

            If Not Me.InternalEditor.IsInEditMode Then
                ' Focusing the combo is what starts edit mode, through OnEnter and OnGotFocus. The
                ' list can only drop while editing.
                Me.Focus()
            ElseIf Not Me.InternalEditor.Focused AndAlso Me.InternalEditor.CanFocus Then
                Me.InternalEditor.Focus()
            End If

            ' Focus can fail, for example on a hidden or disabled control. In that case nothing
            ' drops.
            If Not Me.InternalEditor.IsInEditMode Then
                Exit Sub
            End If

            Me.InternalEditor.DropDown()
        End Sub

        ''' <summary>
        ''' Calls <see cref="UltraCombo.PerformAction(UltraComboAction, Boolean, Boolean)"/> with both shift and ctrl set to false.
        ''' </summary>
        ''' <param name="actionCode">The <see cref="UltraComboAction"/> to perform</param>
        ''' <returns>True if the action could be performed.</returns>
        Public Overridable Function PerformAction(ByVal actionCode As UltraComboAction) As Boolean

            Return Me.PerformAction(actionCode, False, False)
        End Function

        ''' <summary>
        ''' Use to execute actions on the the control. This provides a way of driving the actions in a centralized manner as an alternative from having the actions only invoked 
        ''' from the default keystroke mappings (see <see cref="UltraCombo.KeyActionMappings"/>).
        ''' </summary>
        ''' <param name="actionCode">The <see cref="UltraComboAction"/> to perform</param>
        ''' <param name="shift">Indicates if the shift key is down.</param>
        ''' <param name="control">Indicates if the Ctrl key is down.</param>
        ''' <returns>True if the action could be performed.</returns>
        ''' <remarks>See the <see cref="UltraComboAction"/> for a description of what each action does.</remarks>
        Public Overridable Function PerformAction(ByVal actionCode As UltraComboAction, ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            Return Me.PerformAction(actionCode, shift, control, False)
        End Function

        ''' <summary>
        ''' Overload that is internally called by the public PerformAction and by PerformKeyAction
        ''' </summary>
        ''' <param name="actionCode">Actioncode of action to perform</param>
        ''' <param name="shift">Indicates if the shift key is down.</param>
        ''' <param name="control">Indicates if the Ctrl key is down.</param>
        ''' <param name="checkIfActionIsAllowed">If true, first checks to see if the action is allowed using CurrentState before processing. Will Fail if action is not allowed
        ''' in CurrentState.</param>
        Friend Function PerformAction(ByVal actionCode As UltraComboAction, ByVal shift As Boolean, ByVal control As Boolean, ByVal checkIfActionIsAllowed As Boolean) As Boolean

            Select Case actionCode

                ' The three list actions skip the state check and always report True, even when
                ' nothing changed.
                Case UltraComboAction.ToggleDropdown ' Toggle the drop-down portion
                    Me.ToggleDropdown()
                    Return True

                Case UltraComboAction.Dropdown ' Display drop down portion
                    Me.DropDownList()
                    Return True

                Case UltraComboAction.CloseDropdown ' Hide drop down portion
                    Me.CloseUpList()
                    Return True

                Case Else

                    Dim isAllowed As Boolean = True
                    ' Actions from keys are checked against KeyActionMappings. Calls from code are
                    ' checked against the full action list.
                    If checkIfActionIsAllowed = True Then
                        isAllowed = Me.KeyActionMappings.IsActionAllowed(actionCode, CInt(Me.CurrentState))
                    Else
                        isAllowed = Me.AllActionsMappings.IsActionAllowed(actionCode, CInt(Me.CurrentState))
                    End If

                    If isAllowed Then

                        'Get the next item from the display layout
                        Dim selectable As GridItemBase = Me.DisplayLayout.GetSelectableItem(Me.MapToGridAction(actionCode), shift, control)

                        If Not selectable Is Nothing Then

                            'Call the SelectionStrategy to select the item
                            Dim selectionStrat As ISelectionStrategy = _
                                CType(Me, ISelectionManager).GetSelectionStrategy(selectable)

                            If Not selectionStrat Is Nothing Then
                                Dim selected As Boolean = selectionStrat.ProcessKeyBoardItem(selectable, shift, control)

                                If selected Then
                                    If Me.IsDroppedDown Then
                                        ' Only the first row scroll region is scrolled, and only
                                        ' while the list is open.
                                        Me.DisplayLayout.RowScrollRegions(0).ScrollRowIntoView(TryCast(selectable, UltraGridRow))
                                    End If
                                    ' update the display
                                    '
                                    Me.Update()
                                End If

                                Return selected
                            End If
                        End If
                    End If

                    Return False
            End Select

        End Function

        ' This method maps a ComboAction to a GridLayout Action
        '
        Private Function MapToGridAction(ByVal comboAction As UltraComboAction) As UltraGridAction

            Dim gridAction As UltraGridAction = UltraGridAction.NextRow

            Select Case comboAction

                Case UltraComboAction.FirstRow

                    gridAction = UltraGridAction.FirstRowInGrid

                Case UltraComboAction.LastRow

                    gridAction = UltraGridAction.LastRowInGrid

                Case UltraComboAction.NextRow

                    gridAction = UltraGridAction.NextRow

                Case UltraComboAction.PrevRow

                    gridAction = UltraGridAction.PrevRow

                Case UltraComboAction.PageDown

                    gridAction = UltraGridAction.PageDownRow

                Case UltraComboAction.PageUp

                    gridAction = UltraGridAction.PageUpRow

                Case Else

                    ' Any other action that reaches here throws. Every navigation action that the
                    ' mappings allow therefore needs a case above.
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_271"), SR.GetString("LE_ArgumentException_362"))

            End Select

            Return gridAction

        End Function

        Public Sub ResolveAppearance(ByRef appData As AppearanceData, ByVal requestedProps As AppearancePropFlags)
            ' requestedProps is ByVal here, so the caller's flags are unchanged. The internal
            ' version takes them ByRef and reports which ones were left unresolved.
            Me.ResolveAppearanceInternal(appData, requestedProps)
        End Sub

        Friend Sub ResolveAppearanceInternal(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' get the control level properties
            '
            If Me.HasAppearance Then
                ' Control-level settings merge first. The system-color defaults below only fill
                ' properties that are still unset.
                Me.appearanceHolder.Appearance.MergeData(appData, requestedProps)
            End If

            ' Disabled colors are resolved here as well.

            If (requestedProps And AppearancePropFlags.BackColorDisabled) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColorDisabled) Then
                appData.BackColorDisabled = System.Drawing.SystemColors.Control
                ' Each resolved flag is cleared, so callers and the early return below know what
                ' is left.
                requestedProps = requestedProps And Not AppearancePropFlags.BackColorDisabled
            End If

            If (requestedProps And AppearancePropFlags.ForeColorDisabled) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColorDisabled) Then
                appData.ForeColorDisabled = System.Drawing.SystemColors.GrayText
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColorDisabled
            End If

            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                ' A read-only combo defaults to the Control color and an editable one to Window.
                If Me.IsReadOnly Then
                    appData.BackColor = System.Drawing.SystemColors.Control
                Else
                    appData.BackColor = System.Drawing.SystemColors.Window
                End If
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If (requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                appData.BorderColor = System.Drawing.SystemColors.WindowFrame
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If

            If (requestedProps And AppearancePropFlags.BorderColor3DBase) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) Then
                appData.BorderColor3DBase = System.Drawing.SystemColors.Control
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
            End If

            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appData.ForeColor = System.Drawing.SystemColors.WindowText
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If

            ' if all props have been resolved then return
            '
            If requestedProps = 0 Then
                ' Nothing is left to resolve, so the alignment and image defaults below are
                ' skipped.
                Return
            End If

            ' now for props that always need to be defaulted
            '
            If (requestedProps And AppearancePropFlags.ImageHAlign) <> 0 AndAlso _
                (Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign)) Then

                appData.ImageHAlign = HAlign.Left
                ' Xor clears the bit here only because the test above proved it is set.
                requestedProps = requestedProps Xor AppearancePropFlags.ImageHAlign

            End If

            If (requestedProps And AppearancePropFlags.ImageVAlign) <> 0 AndAlso _
                (Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign)) Then

                appData.ImageVAlign = VAlign.Middle
                requestedProps = requestedProps Xor AppearancePropFlags.ImageVAlign

            End If

            If (requestedProps And AppearancePropFlags.TextHAlign) <> 0 AndAlso _
                (Not appData.HasPropertyBeenSet(AppearancePropFlags.TextHAlign)) Then

                appData.TextHAlign = HAlign.Left
                requestedProps = requestedProps Xor AppearancePropFlags.TextHAlign

            End If

            If (requestedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso _
                (Not appData.HasPropertyBeenSet(AppearancePropFlags.TextVAlign)) Then

                appData.TextVAlign = VAlign.Middle
                requestedProps = requestedProps Xor AppearancePropFlags.TextVAlign

            End If

            If (requestedProps And AppearancePropFlags.ImageBackgroundStyle) <> 0 AndAlso _
                (Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageBackgroundStyle)) Then

                appData.ImageBackgroundStyle = ImageBackgroundStyle.Centered
                requestedProps = requestedProps Xor AppearancePropFlags.ImageBackgroundStyle

            End If

            If (requestedProps And AppearancePropFlags.TextTrimming) <> 0 AndAlso _
                 (Not appData.HasPropertyBeenSet(AppearancePropFlags.TextTrimming)) Then

                appData.TextTrimming = TextTrimming.None
                requestedProps = requestedProps Xor AppearancePropFlags.TextTrimming

            End If

        End Sub

        Friend Sub InternalDataSourceInitialized()
            ' A value that was assigned before the data arrived is resolved now, but only when no
            ' text is shown for it yet.
            If Not Me.selectedValue Is Nothing Then
                If Me.Text Is Nothing OrElse Me.Text.Length <= 0 Then
                    ' Basically this would set the value, select a row...
                    '
                    CType(Me, IValueList).GetText(Me.selectedValue, Me.lastIndex)
                    ' Call the setter so it fires the events
                    CType(Me, IValueList).SelectedItemIndex = Me.lastIndex

                    ' GetText above writes the found row index into lastIndex, and assigning
                    ' SelectedItemIndex raises the selection events.
                    Dim textValue As String = ""

                    ' The display text comes through the data filter, from editor to display form.
                    ' It must be a String or Nothing for DirectCast.
                    textValue = DirectCast(Me.InternalEditor.GetDataFilteredDestinationValue(Me.selectedValue, ConversionDirection.EditorToDisplay, Me.EditorOwner, Me), String)

                    If textValue Is Nothing Then
                        Me.Text = Nothing
                    Else
                        Me.Text = textValue
                    End If
                End If
            End If
        End Sub

        Private Sub SetIdealHeight()
            If Me.AutoSize Then
                ' Setting Height raises OnResize again when the height changes. That second pass
                ' sets the same height and stops.
                MyBase.Height = Me.IdealHeight
            End If
        End Sub

        Private Sub DelayedInvokeEditorFocus()
            ' This runs through BeginInvoke, so the control may have been disposed by the time it
            ' executes.
            If Me.IsDisposed OrElse Me.Disposing Then
                Return
            End If

            ' Focus may have moved elsewhere in the meantime. ContainsFocus also counts the child
            ' text box.
            If Not Me.ContainsFocus Then
                Return
            End If

            If Not Me.InternalEditor.IsInEditMode Then
                Dim editorElement As EmbeddableUIElementBase = TryCast(Me.ControlUIElement.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
                If editorElement IsNot Nothing Then
                    Me.InternalEditor.EnterEditMode(editorElement)
                End If

                ' Restores the selection cached in OnBeforeEditorExitEditMode.
                If Me.InternalEditor.IsInEditMode AndAlso Me.InternalEditor.SupportsSelectableText Then
                    Me.InternalEditor.SelectionStart = Me.cachedSelStart
                    Me.InternalEditor.SelectionLength = Me.cachedSelLength
                    Return
                End If
            ElseIf Me.InternalEditor.CanFocus AndAlso Not Me.InternalEditor.Focused Then
                Me.InternalEditor.Focus()
            End If
        End Sub

#End Region ' Methods

#Region "Interface Implementation"

        ''' <summary>
        ''' Indicates if the current display text is an item in the list.
        ''' </summary>
        ''' <returns>If the current display text is specified in the valuelist as the display 
        ''' text of the item, return true otherwise return false.
        ''' </returns>
        Public Function IsItemInList() As Boolean

            ' Uses Text, which while editing is the typed text rather than the stored text.
            Return Me.IsItemInList(Me.Text)

        End Function

        ''' <summary>
        ''' Indicates if the display text provided is an item in the list.
        ''' </summary>
        ''' <param name="displayText">the display text to check</param>
        ''' <returns>If the displayText provided is a display
        ''' text of the item in the list, returns true otherwise returns false.
        ''' </returns>
        Public Function IsItemInList(ByVal displayText As String) As Boolean

            Dim index As Integer = -1
            CType(Me, IValueList).GetValue(displayText, index)
            ' GetValue reports -1 through its ByRef index when no item has this display text.
            If index = -1 Then
                Return False
            End If
            Return True
        End Function

#End Region

#Region "Events"

        ''' <summary>
        ''' Fired after the DisplayLayout object is created.
        ''' </summary>
        <LocalizedDescription("LD_UltraCombo_E_InitializeLayout")> _
        Public Custom Event InitializeLayout As InitializeLayoutEventHandler
            AddHandler(ByVal value As InitializeLayoutEventHandler)
                ' Handlers are kept in the control's Events list under shared key objects, not in
                ' a delegate field per event.
                Me.Events.AddHandler(EVENT_INTIALIZELAYOUT, value)
            End AddHandler
            RemoveHandler(ByVal value As InitializeLayoutEventHandler)
                Me.Events.RemoveHandler(EVENT_INTIALIZELAYOUT, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As InitializeLayoutEventArgs)
                Dim handler As InitializeLayoutEventHandler = CType(Me.Events(EVENT_INTIALIZELAYOUT), InitializeLayoutEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Fired when data first appears in a row.
        ''' </summary>
        <LocalizedDescription("LD_UltraCombo_E_InitializeRow")> _
        Public Custom Event InitializeRow As InitializeRowEventHandler
            AddHandler(ByVal value As InitializeRowEventHandler)
                Me.Events.AddHandler(EVENT_INTIALIZEROW, value)
            End AddHandler
            RemoveHandler(ByVal value As InitializeRowEventHandler)
                Me.Events.RemoveHandler(EVENT_INTIALIZEROW, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As InitializeRowEventArgs)
                Dim handler As InitializeRowEventHandler = CType(Me.Events(EVENT_INTIALIZEROW), InitializeRowEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Fired after the dropdown list is displayed.
        ''' </summary>
        <LocalizedDescription("LD_UltraCombo_E_AfterDropDown")> _
        Public Custom Event AfterDropDown As EventHandler
            AddHandler(ByVal value As EventHandler)
                Me.Events.AddHandler(EVENT_AFTERDROPDOWN, value)
            End AddHandler
            RemoveHandler(ByVal value As EventHandler)
                Me.Events.RemoveHandler(EVENT_AFTERDROPDOWN, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
                Dim handler As EventHandler = CType(Me.Events(EVENT_AFTERDROPDOWN), EventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Fired after the dropdown list is hidden.
        ''' </summary>
        <LocalizedDescription("LD_UltraCombo_E_AfterCloseUp")> _
        Public Custom Event AfterCloseUp As EventHandler
            AddHandler(ByVal value As EventHandler)
                Me.Events.AddHandler(EVENT_AFTERCLOSEUP, value)
            End AddHandler
            RemoveHandler(ByVal value As EventHandler)
                Me.Events.RemoveHandler(EVENT_AFTERCLOSEUP, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
                Dim handler As EventHandler = CType(Me.Events(EVENT_AFTERCLOSEUP), EventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Fired prior to the dropdown list being made visible.
        ''' </summary>
        <LocalizedDescription("LD_UltraCombo_E_BeforeDropDown")> _
        Public Custom Event BeforeDropDown As CancelEventHandler
            AddHandler(ByVal value As CancelEventHandler)
                Me.Events.AddHandler(EVENT_BEFOREDROPDOWN, value)
            End AddHandler
            RemoveHandler(ByVal value As CancelEventHandler)
                Me.Events.RemoveHandler(EVENT_BEFOREDROPDOWN, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As CancelEventArgs)
                Dim handler As CancelEventHandler = CType(Me.Events(EVENT_BEFOREDROPDOWN), CancelEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Fired after a value is selected from the list.
        ''' </summary>
        <LocalizedDescription("LD_UltraCombo_E_RowSelected")> _
        Public Custom Event RowSelected As RowSelectedEventHandler
            AddHandler(ByVal value As RowSelectedEventHandler)
                Me.Events.AddHandler(EVENT_ROWSELECTED, value)
            End AddHandler
            RemoveHandler(ByVal value As RowSelectedEventHandler)
                Me.Events.RemoveHandler(EVENT_ROWSELECTED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As RowSelectedEventArgs)
                Dim handler As RowSelectedEventHandler = CType(Me.Events(EVENT_ROWSELECTED), RowSelectedEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Fired when value of the combo has been changed.
        ''' </summary>
        <LocalizedDescription("LD_UltraCombo_E_ValueChanged")> _
        Public Custom Event ValueChanged As EventHandler
            AddHandler(ByVal value As EventHandler)
                Me.Events.AddHandler(EVENT_VALUECHANGED, value)
            End AddHandler
            RemoveHandler(ByVal value As EventHandler)
                Me.Events.RemoveHandler(EVENT_VALUECHANGED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
                Dim handler As EventHandler = CType(Me.Events(EVENT_VALUECHANGED), EventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Event fired when the text is not an item in the list.
        ''' </summary>
        <LocalizedDescription("LD_UltraCombo_E_ItemNotInList")> _
        Public Custom Event ItemNotInList As ItemNotInListEventHandler
            AddHandler(ByVal value As ItemNotInListEventHandler)
                Me.Events.AddHandler(EVENT_ITEMNOTINLIST, value)
            End AddHandler
            RemoveHandler(ByVal value As ItemNotInListEventHandler)
                Me.Events.RemoveHandler(EVENT_ITEMNOTINLIST, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.ValidationErrorEventArgs)
                Dim handler As ItemNotInListEventHandler = CType(Me.Events(EVENT_ITEMNOTINLIST), ItemNotInListEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Event fired when one of the editor's buttons has been pressed.
        ''' </summary>
        <LocalizedCategory("LC_Action"), LocalizedDescription("LD_UltraCombo_E_EditorButtonClick")> _
        Public Custom Event EditorButtonClick As Infragistics.Win.UltraWinEditors.EditorButtonEventHandler
            AddHandler(ByVal value As Infragistics.Win.UltraWinEditors.EditorButtonEventHandler)
                Me.Events.AddHandler(EVENT_EDITORBUTTONCLICK, value)
            End AddHandler
            RemoveHandler(ByVal value As Infragistics.Win.UltraWinEditors.EditorButtonEventHandler)
                Me.Events.RemoveHandler(EVENT_EDITORBUTTONCLICK, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs)
                Dim handler As Infragistics.Win.UltraWinEditors.EditorButtonEventHandler = CType(Me.Events(EVENT_EDITORBUTTONCLICK), Infragistics.Win.UltraWinEditors.EditorButtonEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event
        Private Shared EVENT_EDITORBUTTONCLICK As Object = New Object()

        ''' <summary>
        ''' Event fired when the up or down arrow on a spin button has been pressed.
        ''' </summary>
        <LocalizedDescription("LD_UltraCombo_E_EditorSpinButtonClick"), LocalizedCategory("LC_Action")> _
        Public Custom Event EditorSpinButtonClick As Infragistics.Win.UltraWinEditors.SpinButtonClickEventHandler
            AddHandler(ByVal value As Infragistics.Win.UltraWinEditors.SpinButtonClickEventHandler)
                Me.Events.AddHandler(EVENT_EDITORSPINBUTTONCLICK, value)
            End AddHandler
            RemoveHandler(ByVal value As Infragistics.Win.UltraWinEditors.SpinButtonClickEventHandler)
                Me.Events.RemoveHandler(EVENT_EDITORSPINBUTTONCLICK, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.SpinButtonClickEventArgs)
                Dim handler As Infragistics.Win.UltraWinEditors.SpinButtonClickEventHandler = CType(Me.Events(EVENT_EDITORSPINBUTTONCLICK), Infragistics.Win.UltraWinEditors.SpinButtonClickEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event
        Private Shared EVENT_EDITORSPINBUTTONCLICK As Object = New Object()

        ''' <summary>
        ''' Fires after the drop down of an editor button has closed up
        ''' </summary>
        <LocalizedDescription("LD_UltraCombo_E_AfterEditorButtonCloseUp"), LocalizedCategory("LC_Action")> _
        Public Custom Event AfterEditorButtonCloseUp As EditorButtonEventHandler
            AddHandler(ByVal value As EditorButtonEventHandler)
                Me.Events.AddHandler(EVENT_AFTEREDITORBUTTONCLOSEUP, value)
            End AddHandler
            RemoveHandler(ByVal value As EditorButtonEventHandler)
                Me.Events.RemoveHandler(EVENT_AFTEREDITORBUTTONCLOSEUP, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As EditorButtonEventArgs)
                Dim handler As EditorButtonEventHandler = CType(Me.Events(EVENT_AFTEREDITORBUTTONCLOSEUP), EditorButtonEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event
        Private Shared EVENT_AFTEREDITORBUTTONCLOSEUP As Object = New Object()

        ''' <summary>
        ''' Fires prior to the drop down of an editor button
        ''' </summary>
        <LocalizedCategory("LC_Action"), LocalizedDescription("LD_UltraCombo_E_BeforeEditorButtonDropDown")> _
        Public Custom Event BeforeEditorButtonDropDown As BeforeEditorButtonDropDownEventHandler
            AddHandler(ByVal value As BeforeEditorButtonDropDownEventHandler)
                Me.Events.AddHandler(EVENT_BEFOREEDITORBUTTONDROPDOWN, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeEditorButtonDropDownEventHandler)
                Me.Events.RemoveHandler(EVENT_BEFOREEDITORBUTTONDROPDOWN, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforeEditorButtonDropDownEventArgs)
                Dim handler As BeforeEditorButtonDropDownEventHandler = CType(Me.Events(EVENT_BEFOREEDITORBUTTONDROPDOWN), BeforeEditorButtonDropDownEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event
        Private Shared EVENT_BEFOREEDITORBUTTONDROPDOWN As Object = New Object()

        ''' <summary>
        ''' Event fired before an editor button with a button style of either CheckBox, CheckButton or Radio
        ''' is rendered on the screen.  This allows the user to initialize the state of these buttons.
        ''' </summary>
        <LocalizedCategory("LC_Action"), LocalizedDescription("LD_UltraCombo_E_InitializeEditorButtonCheckState")> _
        Public Custom Event InitializeEditorButtonCheckState As Infragistics.Win.UltraWinEditors.InitializeCheckStateEventHandler
            AddHandler(ByVal value As Infragistics.Win.UltraWinEditors.InitializeCheckStateEventHandler)
                Me.Events.AddHandler(EVENT_INITIALIZEEDITORBUTTONCHECKSTATE, value)
            End AddHandler
            RemoveHandler(ByVal value As Infragistics.Win.UltraWinEditors.InitializeCheckStateEventHandler)
                Me.Events.RemoveHandler(EVENT_INITIALIZEEDITORBUTTONCHECKSTATE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.InitializeCheckStateEventArgs)
                Dim handler As Infragistics.Win.UltraWinEditors.InitializeCheckStateEventHandler = CType(Me.Events(EVENT_INITIALIZEEDITORBUTTONCHECKSTATE), Infragistics.Win.UltraWinEditors.InitializeCheckStateEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event
        Private Shared EVENT_INITIALIZEEDITORBUTTONCHECKSTATE As Object = New Object()

        ''' <summary>
        ''' Event fired when an editor button's check state is about to change.  This is only applicable for an editor 
        ''' button whose style is set to CheckButton, CheckBox or Group.
        ''' </summary>
        <LocalizedCategory("LC_Action"), LocalizedDescription("LD_UltraCombo_E_BeforeEditorButtonCheckStateChanged")> _
        Public Custom Event BeforeEditorButtonCheckStateChanged As Infragistics.Win.UltraWinEditors.BeforeCheckStateChangedEventHandler
            AddHandler(ByVal value As Infragistics.Win.UltraWinEditors.BeforeCheckStateChangedEventHandler)
                Me.Events.AddHandler(EVENT_BEFORECHECKSTATECHANGED, value)
            End AddHandler
            RemoveHandler(ByVal value As Infragistics.Win.UltraWinEditors.BeforeCheckStateChangedEventHandler)
                Me.Events.RemoveHandler(EVENT_BEFORECHECKSTATECHANGED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.BeforeCheckStateChangedEventArgs)
                Dim handler As Infragistics.Win.UltraWinEditors.BeforeCheckStateChangedEventHandler = CType(Me.Events(EVENT_BEFORECHECKSTATECHANGED), Infragistics.Win.UltraWinEditors.BeforeCheckStateChangedEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event
        Private Shared EVENT_BEFORECHECKSTATECHANGED As Object = New Object()

        ''' <summary>
        ''' Event fired after an editor button's check state has been altered.  This is only applicable for an editor button whose 
        ''' style is of either CheckButton, CheckBox or Group.  
        ''' </summary>
        <LocalizedDescription("LD_UltraCombo_E_AfterEditorButtonCheckStateChanged"), LocalizedCategory("LC_Action")> _
        Public Custom Event AfterEditorButtonCheckStateChanged As Infragistics.Win.UltraWinEditors.EditorButtonEventHandler
            AddHandler(ByVal value As Infragistics.Win.UltraWinEditors.EditorButtonEventHandler)
                Me.Events.AddHandler(EVENT_AFTERCHECKSTATECHANGED, value)
            End AddHandler
            RemoveHandler(ByVal value As Infragistics.Win.UltraWinEditors.EditorButtonEventHandler)
                Me.Events.RemoveHandler(EVENT_AFTERCHECKSTATECHANGED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs)
                Dim handler As Infragistics.Win.UltraWinEditors.EditorButtonEventHandler = CType(Me.Events(EVENT_AFTERCHECKSTATECHANGED), Infragistics.Win.UltraWinEditors.EditorButtonEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event
        Private Shared EVENT_AFTERCHECKSTATECHANGED As Object = New Object()

#End Region

#Region "Methods for firing events"

        ''' <summary>
        ''' Fires the specified event if the event manager allows it.
        ''' </summary>
        ''' <param name="id">Event to be fired</param>
        ''' <param name="e">specific event args </param>
        Friend Sub FireEvent(ByVal id As ComboEventIds, ByVal e As EventArgs)
            ' The event manager can disable an event. A disabled event is dropped before any
            ' in-progress bookkeeping.
            If Not EventManager.CanFireEvent(id) Then
                Return
            End If
            If Not [Enum].IsDefined(GetType(ComboEventIds), id) Then
                Return
            End If

            ' The in-progress count feeds InInitializeLayout and IsEventInProgress. The Finally
            ' keeps it balanced when a handler throws.
            EventManager.IncrementInProgress(id)

            Try
                Select Case id
                    Case ComboEventIds.AfterDropDown
                        Me.OnAfterDropDown(e)
                    Case ComboEventIds.AfterCloseUp
                        Me.OnAfterCloseUp(e)
                    Case ComboEventIds.BeforeDropDown
                        ' TryCast hands Nothing to the handler method when e has the wrong type
                        ' for the event.
                        Me.OnBeforeDropDown(TryCast(e, CancelEventArgs))
                    Case ComboEventIds.InitializeLayout
                        Me.OnInitializeLayout(TryCast(e, InitializeLayoutEventArgs))
                    Case ComboEventIds.InitializeRow
                        Me.OnInitializeRow(TryCast(e, InitializeRowEventArgs))
                    Case ComboEventIds.RowSelected
                        Me.OnRowSelected(TryCast(e, RowSelectedEventArgs))
                    Case ComboEventIds.ValueChanged
                        Me.OnValueChanged(e)
                    Case ComboEventIds.ItemNotInList
                        Me.OnItemNotInList(TryCast(e, Infragistics.Win.UltraWinEditors.ValidationErrorEventArgs))
                    Case ComboEventIds.FilterRow
                        Me.OnFilterRow(TryCast(e, FilterRowEventArgs))
                    Case ComboEventIds.AfterSortChange
                        Me.OnAfterSortChange(TryCast(e, BandEventArgs))
                    Case ComboEventIds.BeforeSortChange
                        Me.OnBeforeSortChange(TryCast(e, BeforeSortChangeEventArgs))
                    Case ComboEventIds.AfterColPosChanged
                        Me.OnAfterColPosChanged(TryCast(e, AfterColPosChangedEventArgs))
                    Case ComboEventIds.BeforeColPosChanged
                        Me.OnBeforeColPosChanged(TryCast(e, BeforeColPosChangedEventArgs))
                    Case ComboEventIds.BeforeRowFilterDropDown
                        Me.OnBeforeRowFilterDropDown(TryCast(e, BeforeRowFilterDropDownEventArgs))
                    Case ComboEventIds.BeforeRowFilterChanged
                        Me.OnBeforeRowFilterChanged(TryCast(e, BeforeRowFilterChangedEventArgs))
                    Case ComboEventIds.AfterRowFilterChanged
                        Me.OnAfterRowFilterChanged(TryCast(e, AfterRowFilterChangedEventArgs))
                    Case ComboEventIds.BeforeCustomRowFilterDialog
                        Me.OnBeforeCustomRowFilterDialog(TryCast(e, BeforeCustomRowFilterDialogEventArgs))
                    Case ComboEventIds.BeforeRowFilterDropDownPopulate
                        Me.OnBeforeRowFilterDropDownPopulate(TryCast(e, BeforeRowFilterDropDownPopulateEventArgs))
                    Case ComboEventIds.InitializeEditorButtonCheckState
                        Me.OnInitializeEditorButtonCheckState(TryCast(e, Infragistics.Win.UltraWinEditors.InitializeCheckStateEventArgs))
                    Case ComboEventIds.EditorButtonClick
                        Me.OnEditorButtonClick(TryCast(e, Infragistics.Win.UltraWinEditors.EditorButtonEventArgs))
                    Case ComboEventIds.BeforeEditorButtonDropDown
                        Me.OnBeforeEditorButtonDropDown(TryCast(e, Infragistics.Win.UltraWinEditors.BeforeEditorButtonDropDownEventArgs))
                    Case ComboEventIds.AfterEditorButtonCloseUp
                        Me.OnAfterEditorButtonCloseUp(TryCast(e, Infragistics.Win.UltraWinEditors.EditorButtonEventArgs))
                    Case ComboEventIds.EditorSpinButtonClick
                        Me.OnEditorSpinButtonClick(TryCast(e, Infragistics.Win.UltraWinEditors.SpinButtonClickEventArgs))
                    Case ComboEventIds.BeforeEditorButtonCheckStateChanged
                        Me.OnBeforeEditorButtonCheckStateChanged(TryCast(e, Infragistics.Win.UltraWinEditors.BeforeCheckStateChangedEventArgs))
                    Case ComboEventIds.AfterEditorButtonCheckStateChanged
                        Me.OnAfterEditorButtonCheckStateChanged(TryCast(e, Infragistics.Win.UltraWinEditors.EditorButtonEventArgs))
                    Case ComboEventIds.FilterCellValueChanged
                        Me.OnFilterCellValueChanged(TryCast(e, FilterCellValueChangedEventArgs))
                    Case ComboEventIds.InitializeRowsCollection
                        Me.OnInitializeRowsCollection(TryCast(e, InitializeRowsCollectionEventArgs))
                End Select

            Finally
                EventManager.DecrementInProgress(id)
            End Try

        End Sub

        ''' <summary>
        ''' Maps a common event to the combo's event and fires it.
        ''' </summary>
        ''' <param name="id">Event to be fired</param>
        ''' <param name="e">specific event args </param>
        ''' <param name="checkInProgress">If true, the event is not fired while it is in progress</param>
        Friend Overrides Function FireCommonEvent(ByVal id As CommonEventIds, ByVal e As EventArgs, ByVal checkInProgress As Boolean) As Boolean

            Dim eventId As ComboEventIds

            Select Case id
                Case CommonEventIds.AfterSortChange
                    eventId = ComboEventIds.AfterSortChange
                Case CommonEventIds.BeforeSortChange
                    eventId = ComboEventIds.BeforeSortChange
                Case CommonEventIds.FilterRow
                    eventId = ComboEventIds.FilterRow
                Case CommonEventIds.BeforeColPosChanged
                    eventId = ComboEventIds.BeforeColPosChanged
                Case CommonEventIds.AfterColPosChanged
                    eventId = ComboEventIds.AfterColPosChanged
                Case CommonEventIds.BeforeRowFilterDropDown
                    eventId = ComboEventIds.BeforeRowFilterDropDown
                Case CommonEventIds.AfterRowFilterChanged
                    eventId = ComboEventIds.AfterRowFilterChanged
                Case CommonEventIds.BeforeRowFilterChanged
                    eventId = ComboEventIds.BeforeRowFilterChanged
                Case CommonEventIds.BeforeCustomRowFilterDialog
                    eventId = ComboEventIds.BeforeCustomRowFilterDialog
                Case CommonEventIds.BeforeRowFilterDropDownPopulate
                    eventId = ComboEventIds.BeforeRowFilterDropDownPopulate
                Case CommonEventIds.FilterCellValueChanged
                    eventId = ComboEventIds.FilterCellValueChanged
                Case CommonEventIds.InitializeRowsCollection
                    eventId = ComboEventIds.InitializeRowsCollection

                ' Common events that have no combo counterpart are not raised, and the call
                ' reports False.
                Case Else
                    Return False
            End Select

            If checkInProgress Then
                ' With checkInProgress, raising an event again while it is already in progress is
                ' refused.
                If EventManager.InProgress(eventId) Then
                    Return False
                End If
            End If
            Me.FireEvent(eventId, e)
            Return True

        End Function

        Protected Overrides Sub FireAfterCloseUp()
            Dim hasHandler As EventHandler = CType(Events(EVENT_AFTERCLOSEUP), EventHandler)

            ' Without a handler nothing is raised, so no args are allocated and no in-progress
            ' bookkeeping happens.
            If hasHandler Is Nothing Then
                Return
            End If

            Me.FireEvent(ComboEventIds.AfterCloseUp, New EventArgs())
        End Sub

        Protected Overrides Sub FireAfterDropDown()
            Dim hasHandler As EventHandler = CType(Events(EVENT_AFTERDROPDOWN), EventHandler)

            If hasHandler Is Nothing Then
                Return
            End If

            Me.FireEvent(ComboEventIds.AfterDropDown, New EventArgs())
        End Sub

        ''' <summary>
        ''' Raises the <see cref="UltraCombo.BeforeDropDown"/> event.
        ''' </summary>
        Protected Overrides Function FireBeforeDropDown() As Boolean
            Dim hasHandler As CancelEventHandler
            hasHandler = CType(Events(EVENT_BEFOREDROPDOWN), CancelEventHandler)

            If hasHandler Is Nothing Then
                ' With no handler attached, the drop-down is never cancelled.
                Return False
            End If

            ' fire before event and allow it to cancel action
            ' 
            Dim cancelArgs As CancelEventArgs = New CancelEventArgs()
            Me.FireEvent(ComboEventIds.BeforeDropDown, cancelArgs)

            Return cancelArgs.Cancel
        End Function

        Protected Friend Overrides Sub FireInitializeLayout(ByVal e As InitializeLayoutEventArgs)
            ' The base class handles InitializeLayout before the combo raises its own event.
            MyBase.FireInitializeLayout(e)
            Me.FireEvent(ComboEventIds.InitializeLayout, e)
        End Sub

        Protected Overrides Sub FireRowSelected(ByVal e As RowSelectedEventArgs)
            Dim hasHandler As RowSelectedEventHandler

            hasHandler = CType(Events(EVENT_ROWSELECTED), RowSelectedEventHandler)

            If hasHandler Is Nothing Then
                Return
            End If

            Me.FireEvent(ComboEventIds.RowSelected, e)
        End Sub

        Protected Friend Overrides Sub FireInitializeRow(ByVal e As InitializeRowEventArgs)
            Dim hasHandler As InitializeRowEventHandler

            hasHandler = CType(Events(EVENT_INTIALIZEROW), InitializeRowEventHandler)
            If hasHandler Is Nothing Then
                Return
            End If
            Me.FireEvent(ComboEventIds.InitializeRow, e)

        End Sub

        Protected Friend Overridable Sub FireItemNotInList(ByVal e As Infragistics.Win.UltraWinEditors.ValidationErrorEventArgs)
            Dim hasHandler As ItemNotInListEventHandler
            hasHandler = CType(Events(EVENT_ITEMNOTINLIST), ItemNotInListEventHandler)
            If hasHandler Is Nothing Then
                Return
            End If
            Me.FireEvent(ComboEventIds.ItemNotInList, e)
        End Sub

#End Region ' Methods for firing events

#Region "Overriden methods for firing events"

        Protected Overrides Sub OnMouseEnterElement(ByVal e As UIElementEventArgs)
            If Not EventManager.CanFireEvent(ComboEventIds.MouseEnterElement) Then
                Return
            End If

            EventManager.IncrementInProgress(ComboEventIds.MouseEnterElement)

            Try
                MyBase.OnMouseEnterElement(e)
            Catch
                ' Decremented before rethrowing so the count stays balanced. The success path
                ' decrements after the Try.
                EventManager.DecrementInProgress(ComboEventIds.MouseEnterElement)
                Throw
            End Try

            EventManager.DecrementInProgress(ComboEventIds.MouseEnterElement)
        End Sub

        Protected Overrides Sub OnMouseLeaveElement(ByVal e As UIElementEventArgs)
            If Not EventManager.CanFireEvent(ComboEventIds.MouseLeaveElement) Then
                Return
            End If

            EventManager.IncrementInProgress(ComboEventIds.MouseLeaveElement)

            Try
                MyBase.OnMouseLeaveElement(e)
            Catch
                EventManager.DecrementInProgress(ComboEventIds.MouseLeaveElement)
                Throw
            End Try

            EventManager.DecrementInProgress(ComboEventIds.MouseLeaveElement)
        End Sub

#End Region ' Overriden methods for firing events

#Region "Overidable methods for firing events"

        ''' <summary>
        ''' Fires the <see cref="UltraCombo.ValueChanged"/> event.
        ''' </summary>
        ''' <param name="e"><see cref="EventArgs"/> that contains the event data.</param>
        ''' <remarks>
        ''' <p class="body">This event is fired when the value of the combo is changed.</p>
        ''' </remarks>
        Protected Overridable Sub OnValueChanged(ByVal e As EventArgs)
            Dim hasHandler As EventHandler

            hasHandler = CType(Events(EVENT_VALUECHANGED), EventHandler)

            If hasHandler Is Nothing Then
                Return
            End If

            hasHandler(Me, e)
        End Sub

        Protected Overridable Sub OnInitializeLayout(ByVal e As InitializeLayoutEventArgs)
            Dim hasHandler As InitializeLayoutEventHandler

            hasHandler = CType(Events(EVENT_INTIALIZELAYOUT), InitializeLayoutEventHandler)

            If hasHandler Is Nothing Then Return

            hasHandler(Me, e)
        End Sub

        ''' <summary>
        ''' Raises the <see cref="UltraCombo.AfterDropDown"/> event.
        ''' </summary>
        Protected Overridable Sub OnAfterDropDown(ByVal e As EventArgs)
            Dim hasHandler As EventHandler

            hasHandler = CType(Events(EVENT_AFTERDROPDOWN), EventHandler)

            If hasHandler Is Nothing Then
                Return
            End If

            hasHandler(Me, e)
        End Sub

        ''' <summary>
        ''' Raises the <see cref="UltraCombo.AfterCloseUp"/> event.
        ''' </summary>
        Protected Overridable Sub OnAfterCloseUp(ByVal e As EventArgs)
            Dim hasHandler As EventHandler

            hasHandler = CType(Events(EVENT_AFTERCLOSEUP), EventHandler)

            If hasHandler Is Nothing Then
                Return
            End If

            hasHandler(Me, e)
        End Sub

        ''' <summary>
        ''' Raises the <see cref="UltraCombo.BeforeDropDown"/> event.
        ''' </summary>
        Protected Overridable Sub OnBeforeDropDown(ByVal e As CancelEventArgs)
            Dim hasHandler As CancelEventHandler

            hasHandler = CType(Events(EVENT_BEFOREDROPDOWN), CancelEventHandler)

            If hasHandler Is Nothing Then
                Return
            End If

            hasHandler(Me, e)
        End Sub

        Protected Overridable Sub OnRowSelected(ByVal e As RowSelectedEventArgs)
            Dim hasHandler As RowSelectedEventHandler
            hasHandler = CType(Events(EVENT_ROWSELECTED), RowSelectedEventHandler)

            If hasHandler Is Nothing Then
                Return
            End If

            hasHandler(Me, e)
        End Sub

        Protected Overridable Sub OnInitializeRow(ByVal e As InitializeRowEventArgs)
            Dim hasHandler As InitializeRowEventHandler

            hasHandler = CType(Events(EVENT_INTIALIZEROW), InitializeRowEventHandler)
            If hasHandler Is Nothing Then Return
            hasHandler(Me, e)

        End Sub

        Protected Overridable Sub OnItemNotInList(ByVal e As Infragistics.Win.UltraWinEditors.ValidationErrorEventArgs)
            Dim hasHandler As ItemNotInListEventHandler

            hasHandler = CType(Events(EVENT_ITEMNOTINLIST), ItemNotInListEventHandler)
            If hasHandler Is Nothing Then Return
            hasHandler(Me, e)
        End Sub

        Private Sub internalOnInitializeCheckState(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.InitializeCheckStateEventArgs)
            Me.FireEvent(ComboEventIds.InitializeEditorButtonCheckState, e)
        End Sub

        Private Sub internalOnEditorButtonClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs)
            Me.FireEvent(ComboEventIds.EditorButtonClick, e)
        End Sub

        Private Sub internalOnBeforeEditorButtonDropDown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.BeforeEditorButtonDropDownEventArgs)
            Me.FireEvent(ComboEventIds.BeforeEditorButtonDropDown, e)
        End Sub

        Private Sub internalOnAfterEditorButtonCloseUp(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs)
            Me.FireEvent(ComboEventIds.AfterEditorButtonCloseUp, e)
        End Sub

        Private Sub internalOnEditorButtonSpinClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.SpinButtonClickEventArgs)
            Me.FireEvent(ComboEventIds.EditorSpinButtonClick, e)
        End Sub

        Private Sub internalOnBeforeEditorButtonCheckStateChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.BeforeCheckStateChangedEventArgs)
            Me.FireEvent(ComboEventIds.BeforeEditorButtonCheckStateChanged, e)
        End Sub

        Private Sub internalOnAfterEditorButtonCheckStateChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs)
            Me.FireEvent(ComboEventIds.AfterEditorButtonCheckStateChanged, e)
        End Sub

        Private Sub internalOnEditorButtonAdded(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs)

            ' New buttons share the layout's Appearances collection, so their appearances resolve
            ' against the same set as the grid.
            e.Button.Appearances = Me.DisplayLayout.Appearances

        End Sub

        Protected Overridable Sub OnBeforeEditorButtonCheckStateChanged(ByVal e As Infragistics.Win.UltraWinEditors.BeforeCheckStateChangedEventArgs)
            Dim hasHandler As Infragistics.Win.UltraWinEditors.BeforeCheckStateChangedEventHandler
            hasHandler = CType(Events(EVENT_BEFORECHECKSTATECHANGED), Infragistics.Win.UltraWinEditors.BeforeCheckStateChangedEventHandler)
            If hasHandler Is Nothing Then Return
            hasHandler(Me, e)
        End Sub

        Protected Overridable Sub OnAfterEditorButtonCheckStateChanged(ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs)
            Dim hasHandler As Infragistics.Win.UltraWinEditors.EditorButtonEventHandler
            hasHandler = CType(Events(EVENT_AFTERCHECKSTATECHANGED), Infragistics.Win.UltraWinEditors.EditorButtonEventHandler)
            If hasHandler Is Nothing Then Return
            hasHandler(Me, e)
        End Sub

        Protected Overridable Sub OnEditorButtonClick(ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs)
            Dim hasHandler As Infragistics.Win.UltraWinEditors.EditorButtonEventHandler = CType(Events(EVENT_EDITORBUTTONCLICK), Infragistics.Win.UltraWinEditors.EditorButtonEventHandler)
            If hasHandler Is Nothing Then Return
            hasHandler(Me, e)
        End Sub

        Protected Overridable Sub OnInitializeEditorButtonCheckState(ByVal e As Infragistics.Win.UltraWinEditors.InitializeCheckStateEventArgs)
            Dim hasHandler As Infragistics.Win.UltraWinEditors.InitializeCheckStateEventHandler
            hasHandler = CType(Events(EVENT_INITIALIZEEDITORBUTTONCHECKSTATE), Infragistics.Win.UltraWinEditors.InitializeCheckStateEventHandler)
            If hasHandler Is Nothing Then Return
            hasHandler(Me, e)
        End Sub

        Protected Overridable Sub OnEditorSpinButtonClick(ByVal e As Infragistics.Win.UltraWinEditors.SpinButtonClickEventArgs)
            Dim hasHandler As Infragistics.Win.UltraWinEditors.SpinButtonClickEventHandler = CType(Events(EVENT_EDITORSPINBUTTONCLICK), Infragistics.Win.UltraWinEditors.SpinButtonClickEventHandler)
            If hasHandler Is Nothing Then Return
            hasHandler(Me, e)
        End Sub

        Protected Overridable Sub OnBeforeEditorButtonDropDown(ByVal e As Infragistics.Win.UltraWinEditors.BeforeEditorButtonDropDownEventArgs)
            Dim hasHandler As Infragistics.Win.UltraWinEditors.BeforeEditorButtonDropDownEventHandler = CType(Events(EVENT_BEFOREEDITORBUTTONDROPDOWN), Infragistics.Win.UltraWinEditors.BeforeEditorButtonDropDownEventHandler)
            If hasHandler Is Nothing Then Return
            hasHandler(Me, e)
        End Sub

        Protected Overridable Sub OnAfterEditorButtonCloseUp(ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs)
            Dim hasHandler As Infragistics.Win.UltraWinEditors.EditorButtonEventHandler = CType(Events(EVENT_AFTEREDITORBUTTONCLOSEUP), Infragistics.Win.UltraWinEditors.EditorButtonEventHandler)
            If hasHandler Is Nothing Then Return
            hasHandler(Me, e)
        End Sub

        Private Sub OnEditorPropertyChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
            Dim trigger As Infragistics.Shared.PropChangeInfo = propChangeInfo.FindTrigger(Nothing)

            ' Only changes to editor-button properties require the element to be rebuilt.
            If (TypeOf (trigger.PropId) Is Infragistics.Win.UltraWinEditors.EditorButtonPropertyId) AndAlso (Not Me.ControlUIElement Is Nothing) Then
                Me.ControlUIElement.DirtyChildElements()
            End If

            Dim subTrigger As Infragistics.Shared.PropChangeInfo = propChangeInfo.Trigger

            ' Changes from the button collections are raised again under the combo's ButtonsLeft
            ' and ButtonsRight ids, so listeners on the combo see them.
            If Not subTrigger Is Nothing Then
                If subTrigger.Source Is Me.InternalEditor.ButtonsLeft Then
                    Me.NotifyPropChange(Infragistics.Win.UltraWinEditors.EditorButtonPropertyId.ButtonsLeft, subTrigger)
                ElseIf subTrigger.Source Is Me.InternalEditor.ButtonsRight Then
                    Me.NotifyPropChange(Infragistics.Win.UltraWinEditors.EditorButtonPropertyId.ButtonsRight, subTrigger)
                End If
            End If

        End Sub
#End Region ' Overidable methods for firing events

#Region "AboutBox"
        ''' <summary>
        ''' Displays a custom About dialog.
        ''' </summary>
        <Editor(GetType(AboutDialogEditor), GetType(UITypeEditor)), _
            LocalizedDescription("LD_UltraCombo_P_About"), _
            LocalizedCategory("LC_Design"), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
            ParenthesizePropertyName(True), DesignOnly(True)> _
        Public ReadOnly Property About() As Object
            Get
                ' The AboutBox editor edits the editor directly and returns null.
                '
                Return Nothing
            End Get
        End Property
#End Region

#Region "IUltraLicensedComponent Interface Implementation"

        Private ReadOnly Property IUltraLicensedComponent_License() As Infragistics.Shared.UltraLicense Implements IUltraLicensedComponent.License
            Get
                Return Me._license
            End Get
        End Property

#End Region ' IUltraLicensedComponent Interface Implementation

#Region "Friend Methods"

        Friend Function InternalIsInputKey(ByVal keyData As Keys) As Boolean
            Return Me.IsInputKey(keyData)
        End Function

        Friend ReadOnly Property EditorOwner() As UltraGridComboEditorOwner
            Get
                ' Not created once disposal has started; callers may then get Nothing.
                If Me._editorOwner Is Nothing AndAlso Not Me.IsDisposed AndAlso Not Me.Disposing Then
                    Me._editorOwner = New UltraGridComboEditorOwner(Me)
                End If
                Return Me._editorOwner
            End Get
        End Property

        Friend ReadOnly Property InternalEditor() As Infragistics.Win.UltraWinGrid.UltraGridComboEditor
            Get
                If Me._internalEditor Is Nothing AndAlso Not Me.IsDisposed AndAlso Not Me.Disposing Then
                    ' Every handler attached here is removed again in Dispose.
                    Me._internalEditor = New UltraGridComboEditor(Me, False)

                    AddHandler Me._internalEditor.KeyDown, AddressOf Me.OnEditorKeyDown
                    AddHandler Me._internalEditor.KeyPress, AddressOf Me.OnEditorKeyPress
                    AddHandler Me._internalEditor.KeyUp, AddressOf Me.OnEditorKeyUp
                    AddHandler Me._internalEditor.ValueChanged, AddressOf Me.OnEditorValueChanged

                    Me.AttachHandlersToEditorButtonEvents(Me._internalEditor, True)

                    AddHandler Me._internalEditor.AfterEnterEditMode, AddressOf Me.OnAfterEditorEnterEditMode
                    AddHandler Me._internalEditor.AfterExitEditMode, AddressOf Me.OnAfterEditorExitEditMode
                    AddHandler Me._internalEditor.BeforeExitEditMode, AddressOf Me.OnBeforeEditorExitEditMode

                End If
                Return Me._internalEditor

            End Get
        End Property

        Friend ReadOnly Property ExternalEditor() As Infragistics.Win.UltraWinGrid.UltraGridComboEditor
            Get
                If Me._externalEditor Is Nothing AndAlso Not Me.IsDisposed AndAlso Not Me.Disposing Then
                    ' A clone owned by EditorOwner and handed out through
                    ' IProvidesEmbeddableEditor. Only the button events are hooked, matching the
                    ' detach in Dispose.
                    Me._externalEditor = DirectCast(Me.InternalEditor.Clone(Me.EditorOwner), UltraGridComboEditor)
                    Me.AttachHandlersToEditorButtonEvents(Me._externalEditor, False)

                End If

                Return Me._externalEditor

            End Get

        End Property

        Private Sub AttachHandlersToEditorButtonEvents(ByVal editor As Infragistics.Win.UltraWinGrid.UltraGridComboEditor, ByVal isInternalEditor As Boolean)
            If editor Is Nothing OrElse editor.Disposed Then
                Return
            End If

            If isInternalEditor Then
                ' Only the internal editor reports its property changes to the combo.
                AddHandler editor.SubObjectPropChanged, AddressOf Me.OnEditorPropertyChanged
            End If

            AddHandler editor.AfterEditorButtonCloseUp, AddressOf Me.internalOnAfterEditorButtonCloseUp
            AddHandler editor.BeforeEditorButtonDropDown, AddressOf Me.internalOnBeforeEditorButtonDropDown
            AddHandler editor.EditorButtonClick, AddressOf Me.internalOnEditorButtonClick
            AddHandler editor.EditorSpinButtonClick, AddressOf Me.internalOnEditorButtonSpinClick
            AddHandler editor.InitializeEditorButtonCheckState, AddressOf Me.internalOnInitializeCheckState
            AddHandler editor.BeforeEditorButtonCheckStateChanged, AddressOf Me.internalOnBeforeEditorButtonCheckStateChanged
            AddHandler editor.AfterEditorButtonCheckStateChanged, AddressOf Me.internalOnAfterEditorButtonCheckStateChanged
            AddHandler editor.EditorButtonAdded, AddressOf Me.internalOnEditorButtonAdded
        End Sub

        Private Sub DetachHandlersFromEditorButtonEvents(ByVal editor As Infragistics.Win.UltraWinGrid.UltraGridComboEditor, ByVal isInternalEditor As Boolean)
            If editor Is Nothing OrElse editor.Disposed Then
                Return
            End If

            If isInternalEditor Then
                RemoveHandler editor.SubObjectPropChanged, AddressOf Me.OnEditorPropertyChanged
            End If

            RemoveHandler editor.AfterEditorButtonCloseUp, AddressOf Me.internalOnAfterEditorButtonCloseUp
            RemoveHandler editor.BeforeEditorButtonDropDown, AddressOf Me.internalOnBeforeEditorButtonDropDown
            RemoveHandler editor.EditorButtonClick, AddressOf Me.internalOnEditorButtonClick
            RemoveHandler editor.EditorSpinButtonClick, AddressOf Me.internalOnEditorButtonSpinClick
            RemoveHandler editor.InitializeEditorButtonCheckState, AddressOf Me.internalOnInitializeCheckState
            RemoveHandler editor.BeforeEditorButtonCheckStateChanged, AddressOf Me.internalOnBeforeEditorButtonCheckStateChanged
            RemoveHandler editor.AfterEditorButtonCheckStateChanged, AddressOf Me.internalOnAfterEditorButtonCheckStateChanged
            RemoveHandler editor.EditorButtonAdded, AddressOf Me.internalOnEditorButtonAdded
        End Sub

        Private ReadOnly Property IProvidesEmbeddableEditor_Editor() As Infragistics.Win.EmbeddableEditorBase Implements IProvidesEmbeddableEditor.Editor
            Get
                Return Me.ExternalEditor
            End Get
        End Property

        Friend Sub SafeDirtyChildElements()
            If Not Me.element Is Nothing Then
                Me.element.DirtyChildElements(True)
            End If
        End Sub

        Friend Sub OnEditorKeyDown(ByVal sender As Object, ByVal args As KeyEventArgs)
            ' The combo's KeyDown is raised first. A handler that sets Handled stops all further
            ' processing, including Tab navigation.
            Me.OnKeyDown(args)
            If args.Handled Then
                Return
            End If

            Dim focusUserControl As Boolean = False
            If args.KeyData = Keys.Tab OrElse args.KeyData = (Keys.Tab Or Keys.Shift) Then
                focusUserControl = True

                If Me.InternalEditor.IsInEditMode Then
                    ' Edit mode is left before focus moves on.
                    Me.InternalEditor.ExitEditMode(True, True)
                End If

                'When the combo is on a user control, focus the combo itself without
                'focusing the child textbox so that the dialog key is processed
                'and the focus quickly moves on to the next control.

                Dim forward As Boolean = True
                If (args.KeyData And Keys.Shift) = Keys.Shift Then
                    forward = False
                End If

                Dim prevDontGiveFocusToTextBox As Boolean = dontGiveFocusToTextBox
                Try
                    If IsOnUserControl(Me) Then
                        ' Makes OnEnter and OnGotFocus keep focus on the combo instead of the text
                        ' box while the dialog key is processed.
                        dontGiveFocusToTextBox = True

                        If Me.Focus() Then
                            ' Only process dialog keys when focus was set successfully.
                            args.Handled = Me.ProcessDialogKey(args.KeyData)
                            ' If focus did not move on, edit mode is restored right away. This
                            ' uses the same routine that handles posted focus requests, called
                            ' directly here.
                            If Me.Focused Then
                                DelayedInvokeEditorFocus()
                            End If
                        End If
                        Return
                    End If
                Finally
                    ' Restored in Finally, so an exception cannot leave the text box bypassed on
                    ' later focus changes.
                    dontGiveFocusToTextBox = prevDontGiveFocusToTextBox
                End Try

                ' Outside a UserControl, focus is moved directly.
                Me.SetFocusToNextControl(forward)
            End If

            If focusUserControl Then
                ' Tab and Shift+Tab never reach the editor's own key handling.
                Return
            End If

            'Key handling logic is done by the editor
            '
            Dim editorTextListener As IEmbeddableTextBoxListener = Me.InternalEditor

            editorTextListener.OnKeyDown(args)
        End Sub

        ''' <summary>
        ''' Forward the keypress event
        ''' </summary>
        Friend Sub OnEditorKeyPress(ByVal sender As Object, ByVal args As KeyPressEventArgs)
            OnKeyPress(args)
        End Sub

        ''' <summary>
        ''' Forward the keyup event
        ''' </summary>
        Friend Sub OnEditorKeyUp(ByVal sender As Object, ByVal args As KeyEventArgs)
            OnKeyUp(args)
        End Sub

        Friend Shared Function IsOnUserControl(ByVal control As System.Windows.Forms.Control) As Boolean
            If control Is Nothing Then
                Return False
            End If

            Try
                ' Parent is read up the chain under an asserted UIPermission for all windows.
                Dim perm As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)
                perm.Assert()

                ' Iterate up the parent chain from the specified control and see if we encounter a UserControl
                Dim c As System.Windows.Forms.Control = control.Parent
                ' The walk starts at the parent. A UserControl at any ancestor level counts, but
                ' the control itself does not.
                Do While c IsNot Nothing
                    If TypeOf c Is UserControl Then
                        Return True
                    End If
                    c = c.Parent
                Loop
            Catch     ' If we're in low trust situation, we'll just assume the default configuration
                ' Any failure, including a denied permission, counts as not being on a
                ' UserControl.
                Return False
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Whenever the editor's value is modified, update the text of the combo.
        ''' </summary>
        Friend Sub OnEditorValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' TextChanged is not suppressed here, so edits in the text box raise TextChanged
            ' through SelectedItemChangeHelper.
            Me.InitializeText(Me.InternalEditor.CurrentEditText, False)

        End Sub

        Private Sub InitializeText(ByVal text As String, ByVal preventTextChangedEvent As Boolean)
            Dim prevPreventTextChangedEvent As Boolean = Me.preventOnTextChanged
            ' Both flags are saved and restored rather than reset. A call nested in another text
            ' update keeps the outer settings.
            Me.preventOnTextChanged = preventTextChangedEvent
            Dim prevInitializingText As Boolean = Me.initializingText
            ' initializingText makes the Text getter return the stored text, which
            ' SelectedItemChangeHelper then compares with the new text.
            Me.initializingText = True
            Try
                Me.SelectedItemChangeHelper(ComboSelectedItemChangeContext.Text, text)
            Finally
                Me.initializingText = prevInitializingText
                Me.preventOnTextChanged = prevPreventTextChangedEvent
            End Try
        End Sub

        Friend ReadOnly Property BaseText() As String
            Get
                Return MyBase.Text
            End Get
        End Property

        ' Textbox events are routed into this class
        ' so we can control how these events get propagated
        '
        Friend Sub InvokeTextBoxEvent(ByVal eventId As TextBoxEvent, ByVal e As EventArgs)

            ' The mouse cases require MouseEventArgs. Other event ids are ignored.
            Select Case eventId

                Case TextBoxEvent.Click

                    Me.OnClick(e)

                Case TextBoxEvent.DoubleClick

                    Me.OnDoubleClick(e)

                Case TextBoxEvent.MouseDown

                    Me.OnMouseDown(DirectCast(e, MouseEventArgs))

                Case TextBoxEvent.MouseMove

                    Me.OnMouseMove(DirectCast(e, MouseEventArgs))

                Case TextBoxEvent.MouseUp

                    Me.OnMouseUp(DirectCast(e, MouseEventArgs))

                Case TextBoxEvent.MouseHover

                    Me.OnMouseHover(e)

                Case TextBoxEvent.MouseWheel

                    Me.OnMouseWheel(DirectCast(e, MouseEventArgs))

            End Select

        End Sub

        Private ReadOnly Property ShouldEnterEditModeOnFocus() As Boolean
            Get
                'If OnEnter has already been called, focus is already set.
                '
                If Me.hasOnEnterBeenCalled Then
                    Return True
                End If

                Dim perm As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)

                Try
                    perm.Assert()

                    ' Unlike IsOnUserControl, only the direct parent is checked here.
                    Return Not Me.Parent Is Nothing AndAlso (TypeOf (Me.Parent) Is UserControl)
                Catch ex As System.Security.SecurityException
                    ' When Parent may not be read, edit mode is entered anyway. Other exceptions
                    ' propagate.
                    Return True
                End Try
            End Get
        End Property

        Private Sub OnAfterEditorEnterEditMode(ByVal sender As Object, ByVal e As EventArgs)

            If (Me.DropDownStyle = UltraComboStyle.DropDown) Then
                ' In DropDown style, the text box takes the combo's accessible name.
                Me.InternalEditor.TextBox.AccessibleName = Me.AccessibilityObject.Name
            End If

            ' Tells accessibility clients that the child objects changed as the editor entered
            ' edit mode.
            Me.AccessibilityNotifyClientsInternal(AccessibleEvents.Reorder, -1)

        End Sub

        Private Sub OnAfterEditorExitEditMode(ByVal sender As Object, ByVal e As EventArgs)

            Me.AccessibilityNotifyClientsInternal(AccessibleEvents.Reorder, -1)

        End Sub

        Private Sub OnBeforeEditorExitEditMode(ByVal sender As Object, ByVal e As BeforeExitEditModeEventArgs)
            ' Cached so that a cancelled validation can restore the same selection later, in
            ' OnEnter or DelayedInvokeEditorFocus.
            If Me.InternalEditor.SupportsSelectableText Then

                Me.cachedSelStart = Me.InternalEditor.SelectionStart
                Me.cachedSelLength = Me.InternalEditor.SelectionLength

            End If
        End Sub

        ''' <summary>
        ''' Creates and returns this control's AccessibleObject instance.
        ''' </summary>
        ''' <returns>The new AccessibleObject for this control.</returns>
        Protected Friend Overrides Function CreateAccessibilityInstance(ByVal relatedObject As Object) As AccessibleObject

            If relatedObject Is Me Then
                Return New UltraComboAccessibleObject(Me)
            ElseIf TypeOf relatedObject Is ComboDropDownControl Then
                Return New UltraGridBase.UltraGridBaseAccessibleObject(Me)
            Else
                Return MyBase.CreateAccessibilityInstance(relatedObject)
            End If
        End Function

        ''' <summary>
        ''' Synchronizes the selected row, the text and the value of the combo when one of them changes
        ''' and fires the related events.
        ''' </summary>
        ''' <param name="context">Indicates which of the properties has changed.</param>
        ''' <param name="newData">The new data for that property.</param>
        Friend Overrides Sub SelectedItemChangeHelper(ByVal context As ComboSelectedItemChangeContext, ByVal newData As Object)

            ' Don't interact with the editor during this time.
            '
            If Me.refreshingEditorValue = True Then
                ' This flag is raised while this method pushes a context or text into the editor.
                ' Any call back into here during that push stops at once; otherwise the update
                ' would recurse.
                Exit Sub
            End If

            Dim index As Integer = -1
            Dim row As Infragistics.Win.UltraWinGrid.UltraGridRow = Nothing
            Dim text As String = String.Empty
            Dim value As Object = Nothing
            Dim rowChanged As Boolean = False
            Dim textChanged As Boolean = False
            Dim valueChanged As Boolean = False
            Dim editor As UltraGridComboEditor = Nothing

            ' The editor chosen here only decides who applies a row change below. An owner's
            ' editor in edit mode wins over the external editor, which wins over the internal one.
            If TypeOf Me.Owner Is UltraGridComboEditor AndAlso CType(Me.Owner, UltraGridComboEditor).IsInEditMode Then
                'The owner's in edit mode. Use the owner's editor.
                editor = CType(Me.Owner, UltraGridComboEditor)
            ElseIf Me.ExternalEditor.IsInEditMode Then
                editor = Me.ExternalEditor
            Else
                editor = Me.InternalEditor
            End If

            Select Case context

                Case ComboSelectedItemChangeContext.SelectedIndex

                    ' In this context newData must be a boxed Integer.
                    index = DirectCast(newData, Integer)

                    ' If the index is already the selected item then do 
                    ' nothing to avoid any infinite looping because of event firing
                    '
                    If index = CType(Me, IValueList).SelectedItemIndex Then
                        Return
                    End If

                    ' A negative index clears the selection: row and value stay Nothing and text
                    ' stays empty.
                    If index >= 0 Then
                        If index < Me.Rows.Count Then
                            row = Me.Rows(index)
                        End If

                        ' Text is the display member cell as a string, or Nothing when that cell
                        ' is empty. Value is the raw value member cell.
                        text = If(row.Cells(Me.DisplayMemberResolved).Value IsNot Nothing, row.Cells(Me.DisplayMemberResolved).Value.ToString(), Nothing)
                        value = row.Cells(Me.ValueMemberResolved).Value

                    End If

                Case ComboSelectedItemChangeContext.SelectedRow

                    ' Anything that is not a row, including Nothing, clears the selection.
                    row = TryCast(newData, UltraGridRow)

                    ' If new row is already the selected item then do 
                    ' nothing to avoid any infinite looping because of event firing
                    '
                    If row Is Me._selectedRow Then
                        Return
                    End If

                    If Not row Is Nothing Then
                        index = Me.Rows.IndexOf(row)
                        text = If(row.Cells(Me.DisplayMemberResolved).Value IsNot Nothing, row.Cells(Me.DisplayMemberResolved).Value.ToString(), Nothing)
                        value = row.Cells(Me.ValueMemberResolved).Value

                    End If

                Case ComboSelectedItemChangeContext.Text

                    text = DirectCast(newData, String)
                    ' Here Me.Text is the stored text when called through InitializeText.
                    ' String.Compare is case-sensitive, so "abc" replacing "ABC" still goes
                    ' through.
                    If String.Compare(Me.Text, text) = 0 Then
                        Return
                    End If

                    ' With a data filter that can convert display text, the value comes from the
                    ' filter and the row is looked up from that value. Otherwise the row is looked
                    ' up by display text.
                    If Not Me.DataFilter Is Nothing AndAlso Me.InternalEditor.CanHandleConversionInternal(ConversionDirection.DisplayToEditor) = DefaultableBoolean.True Then

                        value = Me.InternalEditor.GetDataFilteredDestinationValue(text, ConversionDirection.DisplayToEditor, Me.EditorOwner, Me)
                        CType(Me, IValueList).GetText(value, index)

                    Else
                        value = CType(Me, IValueList).GetValue(text, index)
                    End If

                    ' Text that matches no item keeps the typed text and clears the row.
                    If index >= 0 Then
                        row = Me.Rows(index)
                    Else
                        row = Nothing
                    End If

                Case ComboSelectedItemChangeContext.Value
                    ' The owner's value is converted to editor form before the comparison, because
                    ' selectedValue is stored in editor form.
                    value = Me.InternalEditor.GetDataFilteredDestinationValue(newData, ConversionDirection.OwnerToEditor, Me.EditorOwner, Me)

                    ' Object.Equals compares by value, so assigning an equal boxed number again
                    ' changes nothing and raises no events.
                    If Object.Equals(value, Me.selectedValue) Then
                        Return
                    End If

                    ' A Nothing value leaves text empty and the index at -1, which clears both row
                    ' and text.
                    If value IsNot Nothing Then
                        text = CType(Me, IValueList).GetText(value, index)

                        If index >= 0 Then
                            row = Me.Rows(index)
                        Else
                            row = Nothing
                        End If
                    End If

            End Select

            'Compare the new Text with current display text
            textChanged = Not (String.Compare(MyBase.Text, text) = 0)

            'Compare the new Value with existing value
            valueChanged = Not Object.Equals(value, Me.selectedValue)
            ' An empty selection is index -1. Clearing a selection that is already empty is
            ' therefore not a row change.
            rowChanged = Not (index = CType(Me, IValueList).SelectedItemIndex)

            If rowChanged Then
                If Not Me._selectedRow Is Nothing Then
                    ' The old row is deselected before the editor is updated. The new row is
                    ' marked selected only after the editor has its context.
                    Me._selectedRow.Selected = False
                End If
                Me._selectedRow = row

                Me.ScrollSelectedRowIntoView(True)

                Me.currentActiveRow = row

                Dim initialEditModeState As Boolean = Me.refreshingEditorValue
                ' Keeps re-entrant calls caused by the editor update out of this method. The
                ' previous value is restored, not cleared, so a nested call cannot drop an outer
                ' guard.
                Me.refreshingEditorValue = True

                Try
                    ' If the editor is in edit mode and the change came from the row or index,
                    ' let the owner handle the selected item change.
                    '
                    If editor.IsInEditMode AndAlso Not Me.Owner Is Nothing AndAlso _
                       (context = ComboSelectedItemChangeContext.SelectedRow OrElse _
                        context = ComboSelectedItemChangeContext.SelectedIndex) Then
                        ' While editing, a row or index change is handed to the owner. Every other
                        ' case sets the editor context directly.
                        Me.Owner.OnSelectedItemChanged()
                    Else
                        Me.EditorOwner.SetEditorContext(Me, index)
                    End If

                Finally
                    ' Reset the InEditMode flag
                    '
                    Me.refreshingEditorValue = initialEditModeState
                End Try

                If Not Me._selectedRow Is Nothing Then
                    Me._selectedRow.Selected = True
                End If
            End If

            If textChanged Then
                Dim prevPreventTextChangedEvent As Boolean = Me.preventOnTextChanged
                Dim prevInitializingText As Boolean = Me.initializingText
                ' The base text is written silently here. TextChanged is raised further down, at
                ' the point each context's event order requires.
                Me.preventOnTextChanged = True
                Me.initializingText = True

                Try
                    MyBase.Text = text
                Finally
                    Me.preventOnTextChanged = prevPreventTextChangedEvent
                    Me.initializingText = prevInitializingText
                End Try
            End If
            If valueChanged Then
                Me.selectedValue = value
            End If

            If Me.InternalEditor.IsInEditMode Then
                If textChanged AndAlso Me.InternalEditor.TextBox IsNot Nothing Then

                    Dim initialEditModeState As Boolean = Me.refreshingEditorValue

                    Me.refreshingEditorValue = True

                    Try
                        ' The live text box is updated under the guard, so its own change cannot
                        ' run this method again.
                        Me.InternalEditor.TextBox.Text = text
                    Finally
                        ' Reset the InEditMode flag
                        '
                        Me.refreshingEditorValue = initialEditModeState
                    End Try

                End If
            End If

            ' With SyncWithCurrencyManager on, this pushes the new selected row to the binding
            ' manager.
            Me.SyncSelectedRowWithCurrencyManager(False)

            ' Events follow the direction of the change: row first for index or row changes, text
            ' first for typing, value first for Value. Each helper returns True when a handler
            ' changed the state again. That nested change has raised its own events, so the
            ' remaining ones are skipped.
            Select Case context
                Case ComboSelectedItemChangeContext.SelectedIndex, ComboSelectedItemChangeContext.SelectedRow
                    'Maintain the order of raising the events: row selected, value changed and text changed
                    If Me.FireRowSelectedEventHelper(rowChanged, index) Then
                        'If the return value is true that means further events shouldn't be raised.
                        Return
                    End If

                    If Me.FireValueChangedEventHelper(valueChanged, value) Then
                        Return
                    End If

                    If Me.FireTextChangedEventHelper(textChanged, text) Then
                        Return
                    End If

                Case ComboSelectedItemChangeContext.Text
                    If Me.FireTextChangedEventHelper(textChanged, text) Then
                        Return
                    End If

                    If Me.FireValueChangedEventHelper(valueChanged, value) Then
                        Return
                    End If

                    If Me.FireRowSelectedEventHelper(rowChanged, index) Then Return
                Case ComboSelectedItemChangeContext.Value
                    If Me.FireValueChangedEventHelper(valueChanged, value) Then Return
                    If Me.FireTextChangedEventHelper(textChanged, text) Then Return
                    If Me.FireRowSelectedEventHelper(rowChanged, index) Then Return
            End Select

            ' Reached only when no event handler replaced the change made above.
            Me.UIElement.DirtyChildElements(True)
        End Sub

        ''' <summary>
        ''' Fires the valueChanged event to the consumer
        ''' </summary>
        ''' <param name="hasChanged">Defines whether the value has really changed or not</param>
        ''' <param name="newValue">Is the new value</param>
        ''' <returns>True when the value was changed by the event handler, otherwise False.</returns>
        Private Function FireValueChangedEventHelper(ByVal hasChanged As Boolean, ByVal newValue As Object) As Boolean
            If Not hasChanged Then
                Return False
            End If

            Me.FireEvent(ComboEventIds.ValueChanged, New EventArgs())

            ' A reference check is enough here. selectedValue was set to this same object above,
            ' and a handler that sets an equal value returns early in the Value branch without
            ' reassigning it.
            Return Me.selectedValue IsNot newValue
        End Function

        ''' <summary>
        ''' Fires the TextChanged events to the consumer
        ''' </summary>
        ''' <param name="hasChanged">Defines whether the text has really changed or not.</param>
        ''' <param name="newText">Is the new text.</param>
        ''' <returns>True when the text was changed by the event handler, otherwise False.</returns>
        Private Function FireTextChangedEventHelper(ByVal hasChanged As Boolean, ByVal newText As String) As Boolean
            If Not hasChanged Then
                Return False
            End If

            ' OnTextChanged still checks preventOnTextChanged, so it stays silent when an outer
            ' InitializeText has suppressed it.
            Me.OnTextChanged(New EventArgs())

            ' Compared against the stored text, so a handler that set Text to something else makes
            ' this return True.
            Return String.Compare(MyBase.Text, newText) <> 0
        End Function

        ''' <summary>
        ''' Raises the rowSelected event
        ''' </summary>
        ''' <param name="hasChanged">Defines whether the index has really changed or not.</param>
        ''' <param name="newIndex">Is the new index.</param>
        ''' <returns>True when the selected index was changed by the event handler, otherwise False.</returns>
        Private Function FireRowSelectedEventHelper(ByVal hasChanged As Boolean, ByVal newIndex As Integer) As Boolean
            If Not hasChanged Then
                Return False
            End If

            Dim e As New RowSelectedEventArgs(Me, Me._selectedRow)

            Me.FireRowSelected(e)

            ' True when a RowSelected handler moved the selection to another index.
            Return newIndex <> CType(Me, IValueList).SelectedItemIndex
        End Function

        Friend Sub SyncSelectedRowWithCurrencyManager(ByVal targetSelectedRow As Boolean)
            If Not Me.SyncWithCurrencyManager Then
                Return
            End If

            Dim layout As UltraGridLayout = Me.DisplayLayout
            ' Only the first band's binding manager is synchronized.
            Dim band As UltraGridBand = If(Not (layout Is Nothing) AndAlso Not layout.Disposed AndAlso layout.Bands.Count > 0, layout.Bands(0), Nothing)

            Dim bmb As System.Windows.Forms.BindingManagerBase = If(Not (band Is Nothing), band.BindingManager, Nothing)
            If bmb Is Nothing Then
                Return
            End If

            If targetSelectedRow Then
                ' Set the selected row from the binding manager's current row.
                '
                Me.SelectedRow = band.GetCurrentRow(False, False)
            Else
                ' Sync the binding manager with the SelectedRow.
                '
                Dim selectedRow As UltraGridRow = Me.SelectedRow
                ' With no selected row, the position is set to -1.
                Dim selectedRowListIndex As Integer = If(Not (selectedRow Is Nothing), selectedRow.ListIndex, -1)

                If selectedRowListIndex <> bmb.Position Then
                    Dim oldIgnoreDSPosChangeFlag As Boolean = layout.IgnoreDataSourePositionChange
                    Try
                        ' Set so the layout ignores the position change it causes itself. The
                        ' previous value is restored afterwards.
                        layout.IgnoreDataSourePositionChange = True
                        bmb.Position = selectedRowListIndex
                    Finally
                        layout.IgnoreDataSourePositionChange = oldIgnoreDSPosChangeFlag
                    End Try
                End If
            End If
        End Sub

#End Region ' Friend Methods

#Region "Constants"

        ''' <summary>
        ''' Same value as the DefaultValue(32767) on MaxLength.
        ''' </summary>
        Private Const defaultMaxLength As Integer = 32767

        Friend Shared DEFAULT_PADDING As Integer = 1

#End Region ' Constants

#Region "Private/Internal Vars"

        Private Shared ReadOnly EVENT_INTIALIZELAYOUT As New Object()
        Private Shared ReadOnly EVENT_INTIALIZEROW As New Object()
        Private Shared ReadOnly EVENT_AFTERDROPDOWN As New Object()
        Private Shared ReadOnly EVENT_AFTERCLOSEUP As New Object()
        Private Shared ReadOnly EVENT_BEFOREDROPDOWN As New Object()
        Private Shared ReadOnly EVENT_ROWSELECTED As New Object()
        Private Shared ReadOnly EVENT_VALUECHANGED As New Object()
        Private Shared ReadOnly EVENT_ITEMNOTINLIST As New Object()

        ' The ultra combo's assigned license if any
        Private _license As UltraLicense

        Private _keyActionMappings As ComboKeyActionMappings

        Private _eventManager As ComboEventManager

        Private element As UltraComboUIElement

        Private dropDownControl As ComboDropDownControl

        Private appearanceHolder As AppearanceHolder

        Private _autoSize As Boolean

        Private _dropDownStyle As UltraComboStyle

        Private _borderStyle As UIElementBorderStyle

        Private _padding As System.Drawing.Size

        ''' <summary>
        ''' Index of the last active row. It is also written through GetText in
        ''' InternalDataSourceInitialized.
        ''' </summary>
        Private lastIndex As Integer

        ' Backing store for the value of the combo
        Private selectedValue As Object

        Private _autoEdit As Boolean

        ' Holds all the action mappings; used by PerformAction
        Private _allActionsMappings As ComboKeyActionMappings

        ' Flag to determine if the OnEnter() method has been called
        Private hasOnEnterBeenCalled As Boolean

        Private inTextChangedEvent As Boolean

        Friend dontGiveFocusToTextBox As Boolean

        Private _displayStyle As EmbeddableElementDisplayStyle

        ' Backing store for the ReadOnly property.
        Private _isReadOnly As Boolean

        Private buttonAppearanceHolder As AppearanceHolder

        Private inOnLeaveMethod As Boolean

        Private inOnEnterMethod As Boolean

        Private preventOnTextChanged As Boolean

        Private initializingText As Boolean

        ''' <summary>
        ''' Passed to IValueList.Activate in OnCreateControl.
        ''' </summary>
        Private valueListOwner As IValueListOwner

        Private _characterCasing As System.Windows.Forms.CharacterCasing

        ''' <summary>
        ''' Set by OnValidating, then read and cleared by OnEnter.
        ''' </summary>
        Private wasLastValidationCancelled As Boolean

        ''' <summary>
        ''' Selection cached when edit mode is left, and restored after a cancelled validation.
        ''' </summary>
        Private cachedSelStart As Integer
        Private cachedSelLength As Integer
        Private _maxLength As Integer
        Private _limitToList As Boolean

        ' We need to remember the last valid value in case we cancel the 
        ' current text and want to revert to the last commited value
        '
        Private lastValidValue As Object

        Private _syncWithCurrencyManager As Boolean

        Private _internalEditor As UltraGridComboEditor

        Private _externalEditor As UltraGridComboEditor

        Private _editorOwner As UltraGridComboEditorOwner

        ' Determines when values are being set to the editor. In SelectedItemChangeHelper
        ' we don't set values to the editor when this flag is true.
        ' 
        Private refreshingEditorValue As Boolean

#End Region ' Private/Internal Vars

#Region "Nested Types"

        Protected Class UltraComboAccessibleObject

            Inherits UltraControlBase.UltraControlAccessibleObject

            Private editor As AccessibleObject = Nothing

            Public Sub New(ByVal ownerControl As UltraCombo)
                MyBase.New(ownerControl)
            End Sub

            Public Overrides Property Name() As String
                Get
                    Dim accessibleName As String = MyBase.Name

                    ' If the Name's not set, get it from the first child
                    ' which should be the Editor
                    If accessibleName Is Nothing AndAlso Me.GetChildCount > 0 Then
                        ' Falls back to the editor child's name when no name has been set.
                        accessibleName = Me.GetChild(0).Name
                    End If

                    Return accessibleName

                End Get
                Set(ByVal Value As String)
                    MyBase.Name = Value
                End Set
            End Property 'Name

            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get
                    ' An explicit AccessibleRole on the control wins. Otherwise the editor child's
                    ' role is used.
                    If Me.Owner.AccessibleRole <> AccessibleRole.Default Then
                        Return Me.Owner.AccessibleRole
                    End If

                    If Me.GetChildCount > 0 Then
                        Return Me.GetChild(0).Role
                    End If

                    Return MyBase.Role
                End Get
            End Property 'Role

            Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject
                ' The first child is the accessible object of the editor.
                '
                If index = 0 Then
                    If Me.editor Is Nothing Then
                        ' Created on first request and cached for later calls.
                        Me.editor = DirectCast(Owner, UltraCombo).InternalEditor.CreateAccessibilityInstance(Me, DirectCast(Owner, UltraCombo).EditorOwner, Me.Owner)
                    End If

                    Return Me.editor
                End If

                ' Index 1 maps to the selected item when a row is selected. Other indexes are
                ' shifted down past the editor and, when present, the selected item before
                ' they reach the base children.
                index -= 1
                If DirectCast(Owner, UltraCombo).SelectedRow IsNot Nothing Then
                    If index = 0 Then
                        Return Me.GetSelected
                    End If

                    index -= 1
                End If
                Return MyBase.GetChild(index)
            End Function 'GetChild

            Public Overrides Function GetChildCount() As Integer
                Return MyBase.GetChildCount + If(DirectCast(Owner, UltraCombo).SelectedRow IsNot Nothing, 2, 1)
            End Function 'GetChildCount

            Public Overrides Function GetFocused() As AccessibleObject
                If Me.Owner.Focused Then
                    ' While the control has focus, the editor child reports what is focused.
                    Return Me.GetChild(0).GetFocused
                Else
                    Return MyBase.GetFocused
                End If
            End Function 'GetFocused

            Public Overrides Function GetSelected() As AccessibleObject
                Return Me.GetChild(0).GetSelected
            End Function 'GetSelected

        End Class

        Friend Enum TextBoxEvent
            Click
            DoubleClick
            MouseDown
            MouseMove
            MouseUp
            MouseHover
            MouseWheel
        End Enum

#End Region ' Nested Types

    End Class

End Namespace
