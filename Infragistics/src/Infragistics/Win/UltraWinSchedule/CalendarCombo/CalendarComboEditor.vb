' Implements the date editor behind the calendar combo: a text box where dates are typed, plus a
' drop-down month calendar hosted by the owning UltraCalendarCombo. DoDropDown reads the typed
' text as a date, syncs the calendar's selection and active day to it, and shows the calendar
' through DropDownManager. It also hooks form Deactivate so the calendar closes when the form
' loses activation. DoCloseUp runs from the calendar close-up handler, form deactivation or text
' box leave, and undoes that setup. Typed text and owner values pass through
' GetAutoConvertedDestinationValue, and owner-bound values are checked against the owner's min and
' max. Text box notifications raise ValueChanged and the combo's TextChanged, except while
' OnAfterEnterEditMode loads the owner's value.
Imports System.ComponentModel
Imports System.Globalization

Namespace Infragistics.Win.UltraWinSchedule.CalendarCombo

    Partial Public Class CalendarComboEditor
        Inherits EditorWithText
        Implements IEmbeddableTextBoxListener

        Private Const idealHeight As Integer = 21

        ''' <summary>
        ''' The combo whose drop-down control, selection, key mappings and events this editor
        ''' drives. Clones made by Clone share the same instance.
        ''' </summary>
        Private m_calendarComboControl As UltraCalendarCombo = Nothing
        ''' <summary>
        ''' True only for the editor created for the combo itself. Only then are BeforeDropDown and
        ''' AfterDropDown fired and calendar close-up forwarded to the control. Clone always passes
        ''' False.
        ''' </summary>
        Private isStandalone As Boolean = False

        ''' <summary>
        ''' Created once by CalendarCloseUpHandler, so every drop-down hands DropDownManager the
        ''' same delegate instance.
        ''' </summary>
        Private m_calendarCloseUpHandler As EventHandler = Nothing

        ' Set while OnAfterEnterEditMode runs, so text changes made there don't raise the control's TextChanged.
        Private isInOnAfterEnterEditMode As Boolean = False

        ' The last value seen by the text changed notification.
        Private lastEditorValue As Object = Nothing

        ''' <summary>
        ''' True only while OnBeforeExitEditMode runs. The Finally there resets it even if the base
        ''' method throws.
        ''' </summary>
        Private m_isInOnBeforeExitEditMode As Boolean = False

        ''' <summary>
        ''' Builds the editor without a default owner. GetDateFromTextBoxText then has only
        ''' DefaultOwner as its fallback when no element is being edited.
        ''' </summary>
        Public Sub New(ByVal control As UltraCalendarCombo, ByVal isStandalone As Boolean)
            Me.m_calendarComboControl = control
            Me.isStandalone = isStandalone
        End Sub

        ''' <summary>
        ''' Used by Clone. The default owner passed to the base is the one GetDateFromTextBoxText
        ''' falls back on when ElementBeingEdited is Nothing.
        ''' </summary>
        Public Sub New(ByVal control As UltraCalendarCombo, ByVal isStandalone As Boolean, ByVal defaultOwner As EmbeddableEditorOwnerBase)
            MyBase.New(defaultOwner)
            Me.m_calendarComboControl = control
            Me.isStandalone = isStandalone
        End Sub

        ''' <summary>
        ''' Returns True only when the calendar was actually shown. It returns False when not in
        ''' edit mode, when there is no element, when the owner is read-only or disabled, when the
        ''' element is not a CalendarComboEditorUIElement, when edit mode is lost after the button
        ''' is pushed, or when BeforeDropDown is cancelled. The steps run in a fixed order:
        ''' position, snapshot, sync the calendar to the text, fire events, show, then hook form
        ''' deactivation.
        ''' </summary>
        Protected Overrides Function DoDropDown() As Boolean
            If Not Me.IsInEditMode OrElse Me.ElementBeingEdited Is Nothing Then
                Return False
            End If

            ' Ignore if read-only or disabled
            If (Me.ElementBeingEdited.Owner.IsReadOnly(Me.ElementBeingEdited.OwnerContext) OrElse _
                Not Me.ElementBeingEdited.Owner.IsEnabled(Me.ElementBeingEdited.OwnerContext)) Then
                Return False
            End If

            ' Stays True while the calendar is open; DoCloseUp sets it back to False.
            Me.TextBoxDisableOwnerOnLeaveNotification = True

            Dim editorElement As CalendarComboEditorUIElement = TryCast(Me.ElementBeingEdited, CalendarComboEditorUIElement)
            If editorElement Is Nothing Then
                Return False
            End If

            ' Show the drop down button in the pushed state while dropping down.
            '
            Dim dropDownButtonElement As Infragistics.Win.UltraWinSchedule.MonthViewMulti.CalendarDropDownButtonUIElement = TryCast(Me.ElementBeingEdited.GetDescendant(GetType(Infragistics.Win.UltraWinSchedule.MonthViewMulti.CalendarDropDownButtonUIElement)), Infragistics.Win.UltraWinSchedule.MonthViewMulti.CalendarDropDownButtonUIElement)
            ' The button may not exist. Its pushed state is undone either by the edit-mode check
            ' just below or after the 100 ms pause at the end.
            If Not dropDownButtonElement Is Nothing Then
                dropDownButtonElement.Pushed = True
                dropDownButtonElement.ButtonState = UIElementButtonState.MouseDownAndOver
            End If

            ' Edit mode is checked again after the button is pushed; if it was lost, the button is
            ' released and nothing drops down.
            If Not Me.IsInEditMode Then
                If Not dropDownButtonElement Is Nothing Then
                    dropDownButtonElement.Pushed = False
                    dropDownButtonElement.ButtonState = UIElementButtonState.MouseOver
                End If

                Return False
            End If

            ' Metrics are refreshed first so SizeToShowAllMonths reflects the current calendar
            ' settings when it sizes the drop-down.
            Me.CalendarComboControl.InternalMetricsChanged()

            Dim dropDownControlSize As Size = Me.CalendarComboControl.MonthSizeInfo.SizeToShowAllMonths

            ' A copy of the element rect, moved by the owner's offset. Example: rect (10,5,120,21)
            ' with offset (0,2) becomes (10,7,120,21) with bottom 28, so a left-aligned drop-down
            ' anchors at client point (10,28) converted to screen.
            Dim dropDownControlLocation As New Rectangle(editorElement.Rect.X, editorElement.Rect.Y, editorElement.Rect.Width, editorElement.Rect.Height)

            Dim dropDownListOffset As Size = Me.ElementBeingEdited.Owner.GetDropDownListOffset(Me.ElementBeingEdited.OwnerContext)
            dropDownControlLocation.Offset(dropDownListOffset.Width, dropDownListOffset.Height)

            Dim dropDownScreenPoint As Point

            ' Right alignment anchors at the element's bottom-right corner, left alignment at its
            ' bottom-left corner. A hidden owner control anchors at its origin.
            If Me.CalendarComboControl.DropDownAlignRight Then
                ' The right-aligned anchor uses Right and Bottom, and the same DropDownAlignRight
                ' flag is passed on to DropDownManager.
                dropDownScreenPoint = editorElement.OwnerControl.PointToScreen(If(editorElement.OwnerControl.Visible, New Point(dropDownControlLocation.Right, dropDownControlLocation.Bottom), New Point(0, 0)))
            Else
                dropDownScreenPoint = editorElement.OwnerControl.PointToScreen(If(editorElement.OwnerControl.Visible, New Point(dropDownControlLocation.Left, dropDownControlLocation.Bottom), New Point(0, 0)))
            End If

            ' Also get the screen rect of the element for which the drop-down is being
            ' popped up. This is so the drop down list can position itself so it doesn't
            ' cover the element.
            '
            Dim excludeRectScreen As Rectangle

            ' When the owner control is hidden, Rectangle.Empty is used, so no screen area is
            ' excluded.
            If editorElement.OwnerControl.Visible Then
                excludeRectScreen = editorElement.OwnerControl.RectangleToScreen(dropDownControlLocation)
            Else
                excludeRectScreen = Rectangle.Empty
            End If

            ' DBNull comes back for null-text matches, empty text, or text that fails to parse. In
            ' that case the calendar opens on today's date while the recorded pre-drop-down value
            ' stays DBNull.
            Dim tmpDate As Object = Me.GetDateFromTextBoxText()
            Dim currentDate As Date = If(Convert.IsDBNull(tmpDate), Date.Today, CType(tmpDate, Date))

            ' The value and a snapshot of the selected ranges are recorded before AutoSelect
            ' changes the selection below.
            Me.CalendarComboControl.InternalPreDropDownValue = tmpDate
            Me.CalendarComboControl.InternalPreDropDownSelection = Me.CalendarComboControl.SelectedDateRanges.CreateSnapShot()

            ' Select the day for the current value in the editor as specified by the AutoSelect and SelectType properties.
            '
            If SelectType.None <> Me.CalendarComboControl.SelectTypeDay AndAlso Me.CalendarComboControl.AutoSelect Then
                ' With AutoSelect on and day selection allowed, null text clears the selection.
                ' Otherwise the single day is applied with both start and end set to currentDate.
                Dim added As Boolean = False
                If Convert.IsDBNull(tmpDate) Then
                    Me.CalendarComboControl.SelectedDateRanges.Clear()
                Else
                    Me.CalendarComboControl.SelectedDateRanges.ApplySelectionChange(Nothing, currentDate, currentDate, True, True, added)
                End If
            End If

            ' The active day becomes the typed date, or today, and its month is brought into view
            ' so the calendar opens on it.
            Me.CalendarComboControl.CalendarInfo.ActiveDay = Me.CalendarComboControl.CalendarInfo.GetDay(currentDate, True)

            Me.CalendarComboControl.InternalInternalEnsureVisible(Me.CalendarComboControl.CalendarInfo.ActiveDay.Month)

            ' Only want this event to fire if we are popping up the dropdown.  If the combo's embedded
            ' then the grid will send this event for us.
            '
            If Me.isStandalone Then
                ' A handler setting Cancel makes DoDropDown return False before anything is shown.
                Dim e As New CancelEventArgs
                Me.CalendarComboControl.FireEvent(CalendarComboEventIds.BeforeDropDown, e)
                If e.Cancel Then
                    Return False
                End If
            End If

            ' Update the bounds of the combo's popped up control
            '
            If m_calendarComboControl.CalendarDropDownUIElement.Rect <> Me.CalendarComboControl.InternalCalendarDropDownControl.ClientRectangle Then
                m_calendarComboControl.CalendarDropDownUIElement.Rect = Me.CalendarComboControl.InternalCalendarDropDownControl.ClientRectangle
            End If

            ' DoCloseUp passes the same host to CloseDropDown.
            Dim host As Control = Me.ElementBeingEdited.Owner.GetControl(Me.ElementBeingEdited.OwnerContext)

            ' When the manager closes the drop-down, the cached handler runs OnCalendarCloseUp.
            ' That calls CloseUp and, for the standalone editor, forwards the close-up to the
            ' control.
            DropDownManager.DropDown(host, Me.CalendarComboControl.InternalCalendarDropDownControl, Nothing, _
                Me.CalendarCloseUpHandler, excludeRectScreen, dropDownControlSize, _
                dropDownScreenPoint, Me.CalendarComboControl.DropDownAlignRight)

            ' If an exception is thrown here, the drop down would dismiss prematurely.
            Try
                Dim uiPermission As System.Security.Permissions.UIPermission = Nothing

                ' The window permission is asserted only when this editor's type shares the
                ' library's public key, and it is reverted after the focus call.
                If Infragistics.Shared.DisposableObject.HasSamePublicKey(Me.GetType()) Then
                    uiPermission = New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)
                    uiPermission.Assert()
                End If

                ' If the edit is a dropdown list, give focus to the parent control
                '
                If Me.ElementBeingEdited.Owner.MustSelectFromList(Me.ElementBeingEdited.OwnerContext) Then
                    ' For list-only owners, focus goes to the owner control rather than staying on
                    ' the text box.
                    Me.ElementBeingEdited.Owner.GetControl(Me.ElementBeingEdited.OwnerContext).Focus()
                End If

                If uiPermission IsNot Nothing Then
                    System.Security.CodeAccessPermission.RevertAssert()
                End If
            Catch
            End Try

            Dim hostControl As Control = Me.ElementBeingEdited.Owner.GetControl(Me.ElementBeingEdited.OwnerContext)
            If Not hostControl Is Nothing Then
                Try
                    ' If the form is inactive and focus is not inside the drop-down, the calendar
                    ' closes at once. Otherwise Deactivate handlers on the form, and on its MDI
                    ' parent, close it later; DoCloseUp removes them again.
                    Dim parentForm As Form = hostControl.FindForm()

                    ' If the form is not null, register an event handler for when the form
                    ' becomes inactive, closing up the combo.
                    '
                    If Not parentForm Is Nothing Then
                        If Not UltraScheduleControlBase.IsFormActive(parentForm) AndAlso Not Me.CalendarComboControl.InternalCalendarDropDownControl.ContainsFocus Then
                            CloseUp()
                        Else
                            AddHandler parentForm.Deactivate, New EventHandler(AddressOf Me.OnFormDeactivate)

                            ' If the form is a MDI child
                            ' then register with the MDI parent as well.
                            '
                            If parentForm.IsMdiChild AndAlso Not parentForm.MdiParent Is Nothing Then
                                AddHandler parentForm.MdiParent.Deactivate, New EventHandler(AddressOf Me.OnFormDeactivate)
                            End If
                        End If
                    End If

                Catch
                End Try
            End If

            ' Fire the after drop-down event.
            '
            If Me.isStandalone Then
                ' Fired only for the standalone editor, and only after the drop-down has been
                ' shown.
                Dim e As New EventArgs
                Me.CalendarComboControl.FireEvent(CalendarComboEventIds.AfterDropDown, e)
            End If

            ' Show the drop down button depressed for some time but do it after dropping down.
            '
            If Not dropDownButtonElement Is Nothing Then
                ' Blocks the calling thread for 100 ms so the pushed button stays visible.
                ' ButtonState 0 and Pushed False then return it to normal.
                System.Threading.Thread.Sleep(100)
                dropDownButtonElement.ButtonState = 0
                dropDownButtonElement.Pushed = False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Does nothing when the element is not a CalendarComboEditorUIElement or the calendar is
        ''' not dropped down. Otherwise it closes the drop-down through the same host DoDropDown
        ''' used, restores owner leave notification, returns focus to the editor, and unhooks the
        ''' Deactivate handlers. RemoveHandler with a new delegate works because delegates for the
        ''' same method and target compare equal.
        ''' </summary>
        Protected Overrides Sub DoCloseUp()
            Dim editorElement As CalendarComboEditorUIElement = TryCast(Me.ElementBeingEdited, CalendarComboEditorUIElement)
            If editorElement Is Nothing Then
                Return
            End If

            If Not Me.IsDroppedDown Then
                Exit Sub
            End If

            Dim host As Control = Me.ElementBeingEdited.Owner.GetControl(Me.ElementBeingEdited.OwnerContext)
            DropDownManager.CloseDropDown(host)

            ' Reverses the True set in DoDropDown before the drop-down was shown.
            Me.TextBoxDisableOwnerOnLeaveNotification = False

            Me.Focus()

            Dim parentForm As Form = Nothing

            If Not Me.ElementBeingEdited Is Nothing Then
                Dim hostControl As Control = Me.ElementBeingEdited.Owner.GetControl(Me.ElementBeingEdited.OwnerContext)
                If Not hostControl Is Nothing Then
                    Try
                        parentForm = hostControl.FindForm()

                        ' If the form is not null, remove the event handler for when the form
                        ' becomes inactive that closes up the combo.
                        '
                        If Not parentForm Is Nothing Then
                            RemoveHandler parentForm.Deactivate, New EventHandler(AddressOf Me.OnFormDeactivate)

                            ' If the form is a MDI child, then remove it from the MDI parent as well.
                            If parentForm.IsMdiChild AndAlso Not parentForm.MdiParent Is Nothing Then
                                RemoveHandler parentForm.MdiParent.Deactivate, New EventHandler(AddressOf Me.OnFormDeactivate)
                            End If

                        End If
                    Catch

                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Always True, so the base editor treats this editor as one with a drop-down.
        ''' </summary>
        Public Overrides ReadOnly Property SupportsDropDown() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Wraps the base call so IsInOnBeforeExitEditMode reads True for exactly its duration,
        ''' including when cancel is set or the base throws.
        ''' </summary>
        Protected Overrides Sub OnBeforeExitEditMode(ByRef cancel As Boolean, ByVal forceExit As Boolean, ByVal applyChanges As Boolean)
            Try
                Me.m_isInOnBeforeExitEditMode = True

                MyBase.OnBeforeExitEditMode(cancel, forceExit, applyChanges)

            Finally
                Me.m_isInOnBeforeExitEditMode = False
            End Try
        End Sub

        ''' <summary>
        ''' Lets code in the same assembly tell whether an exit-edit-mode pass is under way.
        ''' </summary>
        Friend ReadOnly Property IsInOnBeforeExitEditMode() As Boolean
            Get
                Return Me.m_isInOnBeforeExitEditMode
            End Get
        End Property

        ''' <summary>
        ''' After the base enters edit mode, the owner's value is written to Value and recorded as
        ''' lastEditorValue, so the first text change compares against it. The flag keeps the
        ''' combo's TextChanged from firing during this load. If the base has already left edit
        ''' mode, nothing is loaded.
        ''' </summary>
        Protected Overrides Sub OnAfterEnterEditMode()
            Try
                Me.isInOnAfterEnterEditMode = True

                MyBase.OnAfterEnterEditMode()

                If Not Me.IsInEditMode Then
                    Exit Sub
                End If

                Dim newValue As Object = Me.ElementBeingEdited.Owner.GetValue(Me.ElementBeingEdited.OwnerContext)
                Me.Value = newValue

                Me.lastEditorValue = newValue

            Finally
                Me.isInOnAfterEnterEditMode = False
            End Try
        End Sub

        ''' <summary>
        ''' With a data filter, every type is accepted. Without one, only Date, String and Object
        ''' are accepted; for example Integer returns False.
        ''' </summary>
        Public Overrides Function CanEditType(ByVal type As Type) As Boolean

            ' When a data filter is used, all data types can be edited.
            If Me.DataFilter IsNot Nothing Then
                Return True
            End If

            ' DateTime values can be edited in this editor.
            ' String values can be edited when the column has a zero arg format and Format string
            ' set on it. In such case even the DateTime values can be edited in this editor.
            ' Object values can be edited if the actual value in the cell is DateTime.
            '
            If type Is GetType(Date) OrElse type Is GetType(String) OrElse type Is GetType(Object) Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Renders exactly the types it can edit.
        ''' </summary>
        Public Overrides Function CanRenderType(ByVal type As Type) As Boolean
            Return Me.CanEditType(type)
        End Function

        ''' <summary>
        ''' Always False.
        ''' </summary>
        Public Overrides ReadOnly Property CanFocus() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides Property Value() As Object
            Get
                ' Reading Value outside edit mode throws.
                If Not Me.IsInEditMode Then
                    Throw New Exception(SR.GetString("LE_V2_Exception_130"))
                End If

                ' If the owner's data type is a string and no data filter is being used,
                ' return the text being edited.
                '
                If Me.DataFilter Is Nothing AndAlso Me.ElementBeingEdited.Owner.GetDataType(Me.ElementBeingEdited.OwnerContext) Is GetType(String) Then
                    ' For string owners without a filter, the raw edit text is returned unparsed,
                    ' so text that is not a date still reaches the owner.
                    Return Me.CurrentEditText
                End If

                Return MyBase.Value
            End Get
            Set(ByVal value As Object)
                MyBase.Value = value
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Sub SetEditorValueInternal(ByVal newVal As Object)
            If Not Me.IsInEditMode Then
                Throw New Exception(SR.GetString("LE_V2_Exception_130"))
            End If

            ' Convert the value to the editor's display value, taking the data filter into account.
            '
            Dim convertedVal As Object = GetDataFilteredDestinationValue( _
                newVal, ConversionDirection.EditorToDisplay, Me.ElementBeingEdited.Owner, Me.ElementBeingEdited.OwnerContext)

            Me.TextBox.Text = DirectCast(convertedVal, String)
        End Sub

        ''' <summary>
        ''' Height is at least one vertical scroll bar width. When full is False, width is fixed at
        ''' 100. A full, non-value-only size adds one scroll bar width for the drop-down button and
        ''' another when spin buttons show. Example: base width 80, scroll bar width 17, spin
        ''' buttons visible gives 80 + 17 + 17 = 114.
        ''' </summary>
        Public Overrides Function GetSize(ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByVal valueOnly As Boolean, ByVal full As Boolean, ByVal borders As Boolean, ByVal maxTextWidth As Integer) As Size
            Dim rect As Size = Size.Empty
            rect = MyBase.GetSize(owner, ownerContext, valueOnly, full, borders, maxTextWidth)

            rect.Height = Math.Max(SystemInformation.VerticalScrollBarWidth, rect.Height)
            If Not full Then
                rect.Width = 100
                Return rect
            End If

            ' If value only is requested then don't factor in the size of the drop down button.
            '
            If Not valueOnly Then
                ' Take into account the spin buttons as well.
                '
                If m_calendarComboControl.SpinButtonsVisible Then
                    rect.Width += SystemInformation.VerticalScrollBarWidth
                End If

                ' Factor in the drop down button.
                rect.Width += SystemInformation.VerticalScrollBarWidth
            End If

            Return rect
        End Function

        ''' <summary>
        ''' A previous element of the right type is reinitialized and reused. Any other previous
        ''' element is ignored and a new CalendarComboEditorUIElement is created.
        ''' </summary>
        Public Overrides Function GetEmbeddableElement(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByVal includeEditElements As Boolean, ByVal reserveSpaceForEditElements As Boolean, ByVal drawOuterBorders As Boolean, ByVal isToolTip As Boolean, ByVal previousElement As EmbeddableUIElementBase) As EmbeddableUIElementBase
            Dim elem As CalendarComboEditorUIElement = Nothing

            If TypeOf previousElement Is CalendarComboEditorUIElement Then
                elem = DirectCast(previousElement, CalendarComboEditorUIElement)
            End If

            If elem Is Nothing Then
                elem = New CalendarComboEditorUIElement(parentElement, owner, Me, ownerContext, includeEditElements, reserveSpaceForEditElements, drawOuterBorders, isToolTip)
            Else
                elem.Initialize(owner, Me, ownerContext, includeEditElements, reserveSpaceForEditElements, drawOuterBorders, isToolTip)
            End If

            Return elem
        End Function

        Public Overrides Function GetEmbeddableElementType() As Type
            Return GetType(CalendarComboEditorUIElement)
        End Function

        ''' <summary>
        ''' True exactly when the key, with its modifiers, is mapped for the combo's current state,
        ''' so mapped keys reach OnOwnerKeyDown.
        ''' </summary>
        Public Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
            If Me.CalendarComboControl.KeyActionMappings.IsKeyMapped(keyData, CInt(Me.CalendarComboControl.CurrentState)) Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Creates the close-up delegate on first use and returns that same instance afterwards.
        ''' </summary>
        Private ReadOnly Property CalendarCloseUpHandler() As EventHandler
            Get
                If Me.m_calendarCloseUpHandler Is Nothing Then
                    Me.m_calendarCloseUpHandler = New EventHandler(AddressOf Me.OnCalendarCloseUp)
                End If

                Return Me.m_calendarCloseUpHandler
            End Get
        End Property

        Friend ReadOnly Property CalendarComboControl() As UltraCalendarCombo
            Get
                Return Me.m_calendarComboControl
            End Get
        End Property

        ''' <summary>
        ''' Works only in edit mode. The key press modifiers are folded into SpecialKeys, for
        ''' example Ctrl+Shift gives Ctrl Or Shift, and every mapping for KeyCode in the current
        ''' state is performed. All mappings run even after one succeeds. Handled becomes True if
        ''' any action returns True and is never reset to False here.
        ''' </summary>
        Protected Overrides Sub OnOwnerKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

            If Not Me.IsInEditMode Then
                Exit Sub
            End If

            ' Perform the key action mappings of the control for the pressed key.
            '
            If Me.CalendarComboControl.KeyActionMappings.IsKeyMapped(e.KeyData, CInt(Me.CalendarComboControl.CurrentState)) Then
                Dim modifierKeys As SpecialKeys = 0
                If e.Control Then
                    modifierKeys = modifierKeys Or SpecialKeys.Ctrl
                End If
                If e.Shift Then
                    modifierKeys = modifierKeys Or SpecialKeys.Shift
                End If
                If e.Alt Then
                    modifierKeys = modifierKeys Or SpecialKeys.Alt
                End If

                Dim actionMappings() As KeyActionMappingBase = Me.CalendarComboControl.KeyActionMappings.GetActionMappings(e.KeyCode, CInt(Me.CalendarComboControl.CurrentState), modifierKeys)
                Dim handled As Boolean = e.Handled
                Dim mapping As KeyActionMapping

                For Each actionMapping As KeyActionMappingBase In actionMappings
                    mapping = DirectCast(actionMapping, KeyActionMapping)
                    Dim result As Boolean = Me.CalendarComboControl.PerformAction(mapping.ActionCode, e.Shift, e.Control)

                    If result AndAlso Not handled Then
                        handled = True
                    End If
                Next actionMapping

                If handled Then
                    e.Handled = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Always True, so the owner's format string applies to the text while editing too.
        ''' </summary>
        Protected Overrides ReadOnly Property AppliesFormatStringWhenInEditMode() As Boolean
            Get
                ' A zero arg format specified on the owner applies when in edit mode as well.
                '
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Runs when DropDownManager closes the calendar. The standalone editor additionally
        ''' notifies the combo control.
        ''' </summary>
        Private Sub OnCalendarCloseUp(ByVal sender As Object, ByVal e As EventArgs)
            CloseUp()

            If Me.isStandalone Then
                m_calendarComboControl.InternalOnCalendarCloseUp(sender, e)
            End If
        End Sub

        ''' <summary>
        ''' Attached in DoDropDown to the form, and to its MDI parent, so losing activation closes
        ''' the calendar.
        ''' </summary>
        Private Sub OnFormDeactivate(ByVal sender As Object, ByVal e As EventArgs)
            CloseUp()
        End Sub

        ''' <summary>
        ''' Uses the edited element's owner and context, or DefaultOwner with a Nothing context when
        ''' nothing is being edited.
        ''' </summary>
        Friend Function GetDateFromTextBoxText() As Object
            Dim owner As EmbeddableEditorOwnerBase = If(Me.ElementBeingEdited IsNot Nothing, Me.ElementBeingEdited.Owner, Me.DefaultOwner)
            Dim ownerContext As Object = If(Me.ElementBeingEdited IsNot Nothing, Me.ElementBeingEdited.OwnerContext, Nothing)
            Return Me.GetDateFromTextBoxText(owner, ownerContext)
        End Function

        ''' <summary>
        ''' Converts the text DisplayToEditor. If the conversion reports itself invalid,
        ''' DateTime.Now is returned instead. This class's DisplayToEditor path always reports valid
        ''' and yields DBNull for unparsable text.
        ''' </summary>
        Friend Function GetDateFromTextBoxText(ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As Object
            Dim isValidConversion As Boolean
            Dim result As Object = GetDataFilteredDestinationValue(ConversionDirection.DisplayToEditor, isValidConversion, owner, ownerContext)
            If Not isValidConversion Then
                result = DateTime.Now
            End If

            Return result
        End Function

        ''' <summary>
        ''' ValueChanged is raised when the editor is valid, or when the text has just turned null
        ''' after a non-Nothing value. For example, clearing the box gives DBNull and still fires.
        ''' The combo's TextChanged fires only when the owner control is an UltraCalendarCombo and
        ''' OnAfterEnterEditMode is not running. lastEditorValue is updated last, so the next change
        ''' compares against this one.
        ''' </summary>
        Private Sub IEmbeddableTextBoxListener_OnTextChanged() Implements IEmbeddableTextBoxListener.OnTextChanged
            Dim currentValue As Object = Me.GetDateFromTextBoxText()

            If Me.IsValid OrElse (currentValue Is DBNull.Value AndAlso Me.lastEditorValue IsNot Nothing) Then
                Me.RaiseValueChangedEvent()
            End If

            If Me.ElementBeingEdited IsNot Nothing AndAlso Not Me.isInOnAfterEnterEditMode Then
                Dim combo As UltraCalendarCombo = TryCast(Me.ElementBeingEdited.Owner.GetControl(Me.ElementBeingEdited.OwnerContext), UltraCalendarCombo)
                If combo IsNot Nothing Then
                    combo.RaiseTextChangedEvent()
                End If
            End If

            Me.lastEditorValue = currentValue
        End Sub

        ''' <summary>
        ''' Leaving the text box closes an open calendar.
        ''' </summary>
        Private Sub IEmbeddableTextBoxListener_OnLeave() Implements IEmbeddableTextBoxListener.OnLeave
            If Me.IsDroppedDown Then
                CloseUp()
            End If
        End Sub

        ''' <summary>
        ''' Routes text box keys through the same key-mapping path as owner keys, with the text box
        ''' as sender.
        ''' </summary>
        Private Sub IEmbeddableTextBoxListener_OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs) Implements IEmbeddableTextBoxListener.OnKeyDown
            Me.OnOwnerKeyDown(Me.TextBox, e)
        End Sub

        ''' <summary>
        ''' Returns the EditorWithTextUIElement descendant of the edited element, or Nothing when
        ''' nothing is being edited or no such descendant exists.
        ''' </summary>
        Protected Overrides ReadOnly Property EditorWithTextUIElement() As EditorWithTextUIElement
            Get
                If Me.ElementBeingEdited Is Nothing Then
                    Return Nothing
                End If

                Dim element As EditorWithTextUIElement = TryCast(Me.ElementBeingEdited.GetDescendant(GetType(EditorWithTextUIElement)), EditorWithTextUIElement)
                Return element
            End Get
        End Property

        ''' <summary>
        ''' The clone shares the combo control but is never standalone, so it fires no drop-down
        ''' events and forwards no close-up. InitializeFrom then copies this editor's settings.
        ''' </summary>
        Public Overrides Function Clone(ByVal defaultOwner As EmbeddableEditorOwnerBase) As EmbeddableEditorBase
            Dim editor As New CalendarComboEditor(Me.m_calendarComboControl, False, defaultOwner)
            editor.InitializeFrom(Me)
            Return editor
        End Function

        ''' <summary>
        ''' The editor value is always the date parsed from the current text.
        ''' </summary>
        Protected Overrides Function GetEditorValue() As Object
            Return Me.GetDateFromTextBoxText()
        End Function

        ''' <summary>
        ''' Only EditorToOwner is checked here; other directions go to the base. String owners
        ''' without a filter accept anything. Null or DBNull is valid only if the owner is nullable.
        ''' Otherwise the value is converted to the type of the min or max and compared, and a value
        ''' equal to a bound passes.
        ''' </summary>
        Protected Overrides Function IsDestinationValueValid(direction As ConversionDirection, destinationVal As Object, owner As EmbeddableEditorOwnerBase, ownerContext As Object, ByRef message As String) As Boolean
            message = String.Empty

            ' If the conversion is to editor to owner, no need to check if min/max value of
            ' the editor. It's irrelevant.
            '
            If direction = ConversionDirection.EditorToOwner Then
                ' A string owner without a data filter accepts any value.
                '
                If Me.DataFilter Is Nothing AndAlso owner.GetDataType(ownerContext) Is GetType(String) Then
                    Return True
                End If

                ' The min/max checks are skipped for a null value.
                '
                If destinationVal Is Nothing OrElse TypeOf destinationVal Is DBNull Then
                    Return owner.IsNullable(ownerContext)
                End If

                Dim min As Object = owner.GetMinValue(ownerContext)
                Dim max As Object = owner.GetMaxValue(ownerContext)

                If Not min Is Nothing AndAlso Not destinationVal Is Nothing Then
                    ' Convert the destination value to the type of the min value if possible.
                    '
                    If min.GetType() IsNot destinationVal.GetType() AndAlso TypeOf min Is System.IComparable Then
                        Dim formatProvider As System.IFormatProvider = Nothing
                        Dim formatString As String = Nothing

                        owner.GetFormatInfo(ownerContext, formatString, formatProvider)

                        Try
                            ' A failed conversion is swallowed, leaving the types different, so
                            ' the comparison below is skipped and the value passes.
                            destinationVal = System.Convert.ChangeType(destinationVal, min.GetType, formatProvider)
                        Catch
                        End Try
                    End If

                    If destinationVal.GetType() Is min.GetType() AndAlso TypeOf min Is System.IComparable Then
                        Try
                            ' A positive result means the min is greater than the value, so
                            ' validation fails. An exception from CompareTo is swallowed and the
                            ' value passes this check.
                            If CType(min, IComparable).CompareTo(destinationVal) > 0 Then
                                Return False
                            End If
                        Catch
                        End Try
                    End If
                End If

                If Not max Is Nothing AndAlso Not destinationVal Is Nothing Then
                    ' Convert the destination value to the type of the max value if possible.
                    '
                    If max.GetType() IsNot destinationVal.GetType() AndAlso TypeOf max Is System.IComparable Then
                        Dim formatProvider As System.IFormatProvider = Nothing
                        Dim formatString As String = Nothing
                        owner.GetFormatInfo(ownerContext, formatString, formatProvider)

                        Try
                            destinationVal = System.Convert.ChangeType(destinationVal, max.GetType, formatProvider)
                        Catch
                        End Try
                    End If

                    If destinationVal.GetType() Is max.GetType() AndAlso TypeOf max Is System.IComparable Then
                        Try
                            ' A negative result means the max is less than the value, so
                            ' validation fails.
                            If CType(max, IComparable).CompareTo(destinationVal) < 0 Then
                                Return False
                            End If
                        Catch
                        End Try
                    End If
                End If

                Return True
            End If

            Return MyBase.IsDestinationValueValid(direction, destinationVal, owner, ownerContext, message)
        End Function

        Protected Overrides Function GetAutoConvertedDestinationValue(direction As ConversionDirection, sourceVal As Object, destinationType As Type, ByRef isValidConversion As Boolean, owner As EmbeddableEditorOwnerBase, ownerContext As Object) As Object
            ' Handles three directions itself and hands any other direction to the base.
            If direction = ConversionDirection.EditorToOwner Then
                isValidConversion = True

                ' Owner-bound values go through ValueToDataValue and are always reported as valid
                ' conversions.
                Return Me.ValueToDataValue(sourceVal, owner, ownerContext)

            ElseIf direction = ConversionDirection.EditorToDisplay Then
                Dim convStr As String = String.Empty

                ' Null becomes the owner's null text, and a Date is formatted with the owner's
                ' format string and provider. An empty format string gives the general date/time
                ' format. A String passes through only for a string owner without a filter; any
                ' other value becomes an empty string.
                If sourceVal Is Nothing OrElse sourceVal Is DBNull.Value Then
                    owner.GetNullText(ownerContext, convStr)

                ElseIf TypeOf sourceVal Is Date Then
                    Dim dateVal As Date = DirectCast(sourceVal, Date)
                    Dim formatString As String = String.Empty
                    Dim formatProvider As IFormatProvider = Nothing
                    owner.GetFormatInfo(ownerContext, formatString, formatProvider)

                    convStr = dateVal.ToString(formatString, formatProvider)

                ElseIf Me.DataFilter Is Nothing _
                    AndAlso TypeOf sourceVal Is String _
                    AndAlso owner.GetDataType(ownerContext) Is GetType(String) _
                Then
                    convStr = DirectCast(sourceVal, String)
                End If

                isValidConversion = True
                Return convStr

            ElseIf direction = ConversionDirection.DisplayToEditor Then

                ' Always reported valid. Text equal to the owner's null text, and empty or Nothing
                ' text, both become DBNull.
                isValidConversion = True

                Dim stringVal As String = DirectCast(sourceVal, String)

                Dim formatString As String = String.Empty
                Dim formatProvider As IFormatProvider = Nothing
                owner.GetFormatInfo(ownerContext, formatString, formatProvider)

                Try
                    Dim nullText As String = String.Empty
                    If owner.GetNullText(ownerContext, nullText) AndAlso stringVal IsNot Nothing AndAlso stringVal.Equals(nullText) Then
                        Return DBNull.Value
                    End If

                    If stringVal Is Nothing OrElse stringVal.Length = 0 Then
                        Return DBNull.Value
                    End If

                    ' Give priority to the format string before parsing the text freely.
                    If formatString IsNot Nothing AndAlso formatString.Length > 0 Then
                        Try
                            Return System.DateTime.ParseExact(stringVal, formatString, formatProvider, DateTimeStyles.AllowWhiteSpaces)
                        Catch
                        End Try
                    End If

                    ' NoCurrentDateDefault makes time-only text take the minimum date rather than
                    ' today. A failure here is caught and becomes DBNull.
                    Return System.DateTime.Parse(stringVal, formatProvider, DateTimeStyles.NoCurrentDateDefault)

                Catch
                    Return DBNull.Value
                End Try
            End If

            Return MyBase.GetAutoConvertedDestinationValue(direction, sourceVal, destinationType, isValidConversion, owner, ownerContext)
        End Function

        ''' <summary>
        ''' Wraps the editor in the combo-specific accessible object defined below.
        ''' </summary>
        Public Overrides Function CreateAccessibilityInstance(parent As System.Windows.Forms.AccessibleObject, owner As EmbeddableEditorOwnerBase, ownerContext As Object) As System.Windows.Forms.AccessibleObject
            Return (New CalendarComboEditorAccessibleObject(parent, Me, owner, ownerContext)).AccessibleObject
        End Function

        ''' <summary>
        ''' Presents the editor as a combo box whose first child is the drop-down button, with the
        ''' base children following.
        ''' </summary>
        Protected Class CalendarComboEditorAccessibleObject
            Inherits EditorWithText.EditorWithTextAccessibleObject
            ''' <summary>
            ''' Created on first access to DropDownButton and then reused, so the identity check in
            ''' GetChildUIElement matches.
            ''' </summary>
            Private dropDownButtonAccessibleObject As EmbeddableEditorBase.EmbeddableEditorAccessibleObject.DropDownButtonAccessibleObject = Nothing

            Public Sub New(parent As System.Windows.Forms.AccessibleObject, editor As CalendarComboEditor, owner As EmbeddableEditorOwnerBase, ownerContext As Object)
                MyBase.New(parent, editor, owner, ownerContext)
            End Sub

            Public Overrides ReadOnly Property Role() As System.Windows.Forms.AccessibleRole
                Get
                    Return System.Windows.Forms.AccessibleRole.ComboBox
                End Get
            End Property

            ''' <summary>
            ''' Index 0 is the drop-down button; other indexes shift down by one, so GetChild(1)
            ''' returns base child 0.
            ''' </summary>
            Public Overrides Function GetChild(index As Integer) As System.Windows.Forms.AccessibleObject
                If index = 0 Then
                    Return Me.DropDownButton
                End If

                index -= 1
                Return MyBase.GetChild(index)
            End Function

            Public Overrides Function GetChildCount() As Integer
                ' One extra child for the drop-down button.
                Return MyBase.GetChildCount() + 1
            End Function

            Protected Overrides Function GetChildUIElement(child As AccessibleObjectWrapper) As UIElement
                ' Maps the cached button object back to the calendar drop-down button element
                ' under the editor's element, or Nothing when there is no element.
                If Me.dropDownButtonAccessibleObject IsNot Nothing AndAlso Me.dropDownButtonAccessibleObject Is child Then
                    Dim element As UIElement = Me.UIElement
                    If element IsNot Nothing Then
                        Return element.GetDescendant(GetType(Infragistics.Win.UltraWinSchedule.MonthViewMulti.CalendarDropDownButtonUIElement))
                    End If

                    Return Nothing
                End If

                Return MyBase.GetChildUIElement(child)
            End Function

            Private ReadOnly Property DropDownButton As System.Windows.Forms.AccessibleObject
                Get
                    If Me.dropDownButtonAccessibleObject Is Nothing Then
                        Me.dropDownButtonAccessibleObject = New EmbeddableEditorBase.EmbeddableEditorAccessibleObject.DropDownButtonAccessibleObject(Me)
                    End If

                    Return Me.dropDownButtonAccessibleObject.AccessibleObject
                End Get
            End Property

        End Class

    End Class

End Namespace
