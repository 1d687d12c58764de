' Exposes the day view's editor, time-zone and appearance settings and runs its keyboard and
' programmatic actions. Most property setters follow one pattern: they ignore a value equal to the
' current one, store the new value, raise NotifyPropChange with the matching PropertyIds entry and
' mark the control's UI elements dirty so they are laid out again; ShouldSerialize/Reset pairs
' tell the designer which values to persist. Actions flow from PerformAction to PerformKeyAction,
' which checks the key action mappings and raises the before/after events around
' PerformKeyActionHelper, the dispatcher to navigation helpers and the in-place appointment edit
' manager. Several actions rebuild SelectedTimeSlotRange from the selected appointments and then
' clear that selection. The remaining methods turn a time or an index into a scroll position and
' map a point to the appointment drawn there.
#Region "Imports"

Imports System
Imports System.Data
Imports System.Windows.Forms
Imports System.Diagnostics
Imports System.Collections.ObjectModel

#Region "Infragistics Namespaces"

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinScrollBar
Imports Infragistics.Win.UltraWinSchedule.DayView
Imports Infragistics.Win.UIElementDrawFilters
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports Infragistics.Win.UltraWinSchedule
Imports Infragistics.Shared.Serialization
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.InteropServices

#End Region 'Infragistics Namespaces

#End Region 'Imports

Namespace Infragistics.Win.UltraWinSchedule

    Partial Public Class UltraDayView
        Inherits UltraScheduleControlBase

#Region "Member Variables"


#End Region 'Member Variables

#Region "Constructor/Dispose"

#End Region 'Constructor/Dispose	

#Region "Properties"

        ''' <summary>
        ''' Appearance applied to time slots inside working hours, held in a lazily created
        ''' AppearanceHolder that resolves against the control's shared Appearances collection.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
            LocalizedDescription("LD_UltraDayView_P_WorkingHourTimeSlotAppearance"), _
            DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property WorkingHourTimeSlotAppearance() As AppearanceBase
            Get
                ' The getter creates the holder on first access, so merely reading the property
                ' allocates it; use HasWorkingHourTimeSlotAppearance to test without that side
                ' effect.
                If Me.workingHourTimeSlotAppearanceHolder Is Nothing Then
                    Me.workingHourTimeSlotAppearanceHolder = New AppearanceHolder()
                    ' The handler is attached only when the holder is created, so it is subscribed
                    ' exactly once for the holder's lifetime.
                    AddHandler Me.workingHourTimeSlotAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                ' Collection is reassigned on every read so the holder always resolves against the
                ' control's current Appearances collection before the appearance is returned.
                Me.workingHourTimeSlotAppearanceHolder.Collection = Me.Appearances
                Return Me.workingHourTimeSlotAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' The update runs when there is no holder yet, when the holder holds no
                ' appearance, or when a different appearance object is assigned; assigning the
                ' object already held is a no-op.
                If Me.workingHourTimeSlotAppearanceHolder Is Nothing _
                    OrElse Not Me.workingHourTimeSlotAppearanceHolder.HasAppearance _
                    OrElse value IsNot Me.workingHourTimeSlotAppearanceHolder.Appearance Then

                    If Me.workingHourTimeSlotAppearanceHolder Is Nothing Then
                        Me.workingHourTimeSlotAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.workingHourTimeSlotAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    Me.workingHourTimeSlotAppearanceHolder.Collection = Me.Appearances
                    Me.workingHourTimeSlotAppearanceHolder.Appearance = value

                    ' Repaints immediately as well as notifying, because the appearance changes
                    ' how existing time slots are drawn.
                    Me.Invalidate()
                    Me.NotifyPropChange(PropertyIds.WorkingHourTimeSlotAppearance)
                End If
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
            Browsable(False)> _
        Public ReadOnly Property HasWorkingHourTimeSlotAppearance() As Boolean
            Get
                ' Checks the field directly, so unlike the getter it never creates the holder.
                Return Me.workingHourTimeSlotAppearanceHolder IsNot Nothing AndAlso Me.workingHourTimeSlotAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Serialized only when an appearance exists and the holder itself reports something worth
        ''' persisting.
        ''' </summary>
        Protected Function ShouldSerializeWorkingHourTimeSlotAppearance() As Boolean
            Return Me.HasWorkingHourTimeSlotAppearance AndAlso _
                Me.workingHourTimeSlotAppearanceHolder.ShouldSerialize()
        End Function

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetWorkingHourTimeSlotAppearance()
            ' The holder is reset rather than discarded; with no appearance there is nothing to
            ' reset.
            If Me.HasWorkingHourTimeSlotAppearance Then
                Me.workingHourTimeSlotAppearanceHolder.Reset()
            End If
        End Sub

#Region "AppointmentEditor"

        ''' <summary>
        ''' Embeddable editor used for in-place appointment editing; hidden from the property grid
        ''' and compared by reference in the setter.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
         Browsable(False)> _
       Public Property AppointmentEditor() As EmbeddableEditorBase
            Get
                Return Me._appointmentEditor
            End Get
            Set(ByVal value As EmbeddableEditorBase)
                ' Reference comparison, so assigning the same editor instance raises no
                ' notification.
                If Not value Is Me._appointmentEditor Then
                    Me._appointmentEditor = value

                    Me.NotifyPropChange(PropertyIds.AppointmentEditor)
                End If
            End Set
        End Property

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppointmentEditor()
            Me.AppointmentEditor = Nothing
        End Sub

        ''' <summary>
        ''' Any non-null editor counts as a value to serialize; Reset returns it to Nothing.
        ''' </summary>
        Public Function ShouldSerializeAppointmentEditor() As Boolean
            Return Me._appointmentEditor IsNot Nothing
        End Function

#End Region 'AppointmentEditor
        '
        '	This property is used to identify the editor control on the associated form.
        '
        <TypeConverter(GetType(EmbeddableEditorBase.EmbeddableEditorControlConverter)), _
            LocalizedCategory("LC_Behavior"), _
            LocalizedDescription("LDR_P_AppointmentEditorControl")> _
        Public Property AppointmentEditorControl() As Control
            Get
                '
                '	Handle the design-time case where the name of the control is 
                '	provided rather than the actual reference.
                '
                If Me._appointmentEditorControl Is Nothing AndAlso _
                    Not Me.appointmentEditorControlName Is Nothing AndAlso _
                    Not Me.IsInitializing AndAlso _
                    Not Me.Disposing AndAlso Not Me.IsDisposed Then

                    ' At design time the control may be known only by name; the first read after
                    ' initialization resolves that name against the containing form and caches the
                    ' reference.
                    Try
                        '
                        '	Assert that the calling object has rights to access unsafe windows 
                        '	  and objects.
                        '
                        Dim unsafeWindow As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)
                        unsafeWindow.Assert()

                        ' The search covers the controls contained in the form returned by
                        ' FindForm, matching on the stored name.
                        Dim ec As Control = Infragistics.Win.Utilities.FindContainedControlByName(MyBase.FindForm, Me.appointmentEditorControlName)

                        ' A control found by name is accepted only if it implements
                        ' IProvidesEmbeddableEditor; otherwise the field stays Nothing.
                        If TypeOf ec Is IProvidesEmbeddableEditor Then
                            Me._appointmentEditorControl = ec
                        End If

                        ' The pending name is cleared whether or not a match was found, so the
                        ' lookup runs once; if a SecurityException is thrown before this line, the
                        ' name survives and a later read tries again.
                        Me.appointmentEditorControlName = Nothing
                    Catch ex As System.Security.SecurityException
                    End Try
                End If

                ' Returns Nothing while initializing or disposing, or when no control with that
                ' name implements the editor interface.
                Return Me._appointmentEditorControl
            End Get
            Set(ByVal value As Control)
                ' Reassigning the current control returns early without clearing the pending name
                ' or notifying.
                If value Is Me._appointmentEditorControl Then
                    Return
                End If

                ' Nothing clears the property; a control is accepted only when it implements
                ' IProvidesEmbeddableEditor.
                If value Is Nothing OrElse TypeOf value Is IProvidesEmbeddableEditor Then
                    Me._appointmentEditorControl = value
                    ' Clearing the name stops a later getter call from replacing an explicitly set
                    ' value with the design-time name lookup.
                    Me.appointmentEditorControlName = Nothing

                    Me.NotifyPropChange(PropertyIds.AppointmentEditorControl)
                Else
                    ' Any other control type is rejected and the exception message includes the
                    ' control's Name.
                    Throw New ArgumentException(SR.GetString("LER_Exception_EditorControl", value.Name))
                End If
            End Set
        End Property

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppointmentEditorControl()
            Me.AppointmentEditorControl = Nothing
        End Sub

        Public Function ShouldSerializeAppointmentEditorControl() As Boolean
            Return Me._appointmentEditorControl IsNot Nothing
        End Function

        ''' <summary>
        ''' Reflects the edit state held by EditorInfoProvider rather than a field of this control.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
            Browsable(False)> _
        Public ReadOnly Property IsInEditMode() As Boolean
            Get
                Return Me.EditorInfoProvider.IsInEditMode
            End Get
        End Property

        <LocalizedCategory("LC_Behavior"), _
            LocalizedDescription("LDR_P_ShowEditorButtons")> _
        Public Property ShowEditorButtons() As ShowEditorButtons
            Get
                Return Me._showEditorButtons
            End Get
            Set(ByVal Value As ShowEditorButtons)
                ' The enum value is validated only when it differs from the current value, so an
                ' undefined value equal to the stored one never reaches the check.
                If Value <> Me._showEditorButtons Then
                    If Not [Enum].IsDefined(GetType(Infragistics.Win.UltraWinSchedule.ShowEditorButtons), Value) Then
                        Throw New ArgumentException("Invalid ShowEditorButtons value.")
                    End If

                    Me._showEditorButtons = Value

                    Me.NotifyPropChange(PropertyIds.ShowEditorButtons)

                    ' ControlUIElement can be Nothing before the control has built its elements,
                    ' so the dirty call is guarded.
                    If Not Me.ControlUIElement Is Nothing Then
                        Me.ControlUIElement.DirtyChildElements(True)
                    End If
                End If
            End Set
        End Property

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetShowEditorButtons()
            ' Reset goes through the setter, so it validates, notifies and dirties the elements
            ' like any other assignment.
            Me.ShowEditorButtons = UltraDayView.defaultShowEditorButtons
        End Sub

        Protected Function ShouldSerializeShowEditorButtons() As Boolean
            Return Me._showEditorButtons <> UltraDayView.defaultShowEditorButtons
        End Function

        <LocalizedCategory("LC_Appearance"), _
            LocalizedDescription("LD_UltraDayView_P_AdditionalTimeZoneLabel")> _
        Public Property AdditionalTimeZoneLabel() As String
            Get
                ' The getter turns a stored Nothing into String.Empty, so callers and
                ' ShouldSerialize never see Nothing.
                If Me._additionalTimeZoneLabel Is Nothing Then
                    Me._additionalTimeZoneLabel = String.Empty
                End If
                Return Me._additionalTimeZoneLabel
            End Get
            Set(ByVal value As String)
                ' VB string comparison treats Nothing and String.Empty as equal, so switching
                ' between them raises no change notification.
                If value <> Me._additionalTimeZoneLabel Then
                    Me._additionalTimeZoneLabel = value

                    Me.NotifyPropChange(PropertyIds.AdditionalTimeZoneLabel)

                    If Not Me.ControlUIElement Is Nothing Then
                        Me.ControlUIElement.DirtyChildElements(True)
                    End If
                End If
            End Set
        End Property

        Protected Function ShouldSerializeAdditionalTimeZoneLabel() As Boolean
            ' Uses the property getter, which cannot return Nothing, so Length is always safe
            ' here.
            Return Me.AdditionalTimeZoneLabel.Length > 0
        End Function

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetAdditionalTimeZoneLabel()
            Me.AdditionalTimeZoneLabel = String.Empty
        End Sub


        <LocalizedCategory("LC_Appearance"), _
            LocalizedDescription("LD_UltraDayView_P_CurrentTimeZoneLabel")> _
        Public Property CurrentTimeZoneLabel() As String
            Get
                ' Same normalization as AdditionalTimeZoneLabel: a stored Nothing is returned as
                ' String.Empty.
                If Me._currentTimeZoneLabel Is Nothing Then
                    Me._currentTimeZoneLabel = String.Empty
                End If
                Return Me._currentTimeZoneLabel
            End Get
            Set(ByVal value As String)
                If value <> Me._currentTimeZoneLabel Then
                    Me._currentTimeZoneLabel = value
                    Me.NotifyPropChange(PropertyIds.CurrentTimeZoneLabel)
                    '
                    '	To redraw UI element
                    '
                    If Not Me.ControlUIElement Is Nothing Then
                        Me.ControlUIElement.DirtyChildElements(True)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Only a non-empty label is persisted; Reset restores String.Empty through the setter.
        ''' </summary>
        Protected Function ShouldSerializeCurrentTimeZoneLabel() As Boolean
            Return Me.CurrentTimeZoneLabel.Length > 0
        End Function

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetCurrentTimeZoneLabel()
            Me.CurrentTimeZoneLabel = String.Empty
        End Sub

        <LocalizedCategory("LC_Behavior"), _
            LocalizedDescription("LD_UltraDayView_P_AdditionalTimeZoneUtcOffset"), _
            Editor(GetType(TimeZoneUtcOffsetTypeEditor), GetType(UITypeEditor)), _
            TypeConverter(GetType(TimeZoneUtcOffsetTypeConverter))> _
        Public Property AdditionalTimeZoneUtcOffset() As System.TimeSpan
            Get
                Return Me._additionalTimeZoneUtcOffset
            End Get
            Set(ByVal value As System.TimeSpan)

                ' An equal offset is ignored before validation, so no time slots are dirtied.
                If value = Me._additionalTimeZoneUtcOffset Then Return

                ' Only the Hours component of the TimeSpan is range-checked, so for example +12:45
                ' passes because its Hours is 12, while +13:00 throws.
                If value.Hours > 12 OrElse value.Hours < -13 Then
                    Throw New System.Exception(SR.GetString("LE_UltraDayView_AdditionalTimeZoneUtcOffset_InvalidTimeSpan"))
                End If

                Me._additionalTimeZoneUtcOffset = value
                ' Time slots are dirtied before the notification because their values depend on
                ' the additional zone's offset.
                Me.DirtyTimeSlots(True)
                Me.NotifyPropChange(PropertyIds.AdditionalTimeZoneUtcOffset)

                If Not Me.ControlUIElement Is Nothing Then
                    Me.ControlUIElement.DirtyChildElements(True)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeAdditionalTimeZoneUtcOffset() As Boolean
            ' A zero offset is the default and is not serialized.
            Return Me.AdditionalTimeZoneUtcOffset <> TimeSpan.Zero
        End Function

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetAdditionalTimeZoneUtcOffset()
            Me.AdditionalTimeZoneUtcOffset = TimeSpan.Zero
        End Sub

        <LocalizedCategory("LC_Appearance"), _
            LocalizedDescription("LD_UltraDayView_P_AdditionalTimeZoneVisible")> _
        Public Property AdditionalTimeZoneVisible() As Boolean
            Get
                Return Me._additionalTimeZoneVisible
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._additionalTimeZoneVisible Then
                    Me._additionalTimeZoneVisible = value
                    ' Showing or hiding the additional zone changes how wide the time slot
                    ' descriptor area must be, so its width is marked for remeasurement.
                    Me.TimeSlotDescriptorAreaMetrics.WidthDirty = True
                    '
                    '	To redraw UI element
                    '
                    Me.NotifyPropChange(PropertyIds.AdditionalTimeZoneVisible)

                    If Not Me.ControlUIElement Is Nothing Then
                        Me.ControlUIElement.DirtyChildElements(True)
                    End If
                End If
            End Set
        End Property

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetAdditionalTimeZoneVisible()
            ' No ShouldSerialize method for this property appears alongside its Reset.
            Me.AdditionalTimeZoneVisible = False
        End Sub


        <LocalizedCategory("LC_Appearance"), _
            LocalizedDescription("LD_UltraDayView_P_AppointmentShadowVisible")> _
        Public Property AppointmentShadowVisible() As DefaultableBoolean
            Get
                ' Stored as a DefaultableBoolean; the effective value is read from
                ' AppointmentShadowVisibleResolved.
                Return Me._appointmentShadowVisible
            End Get
            Set(ByVal value As DefaultableBoolean)
                If value <> Me._appointmentShadowVisible Then
                    Me._appointmentShadowVisible = value
                    Me.NotifyPropChange(PropertyIds.AppointmentShadowVisible)
                    '
                    '	To redraw UI element
                    '
                    If Not Me.ControlUIElement Is Nothing Then
                        Me.ControlUIElement.DirtyChildElements(True)
                    End If
                End If
            End Set
        End Property

        Protected Function ShouldSerializeAppointmentShadowVisible() As Boolean
            Return Me.AppointmentShadowVisible <> DefaultableBoolean.Default
        End Function

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppointmentShadowVisible()
            Me.AppointmentShadowVisible = DefaultableBoolean.Default
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
            Browsable(False)> _
        Public ReadOnly Property AppointmentShadowVisibleResolved() As Boolean
            Get
                ' An explicit True or False always wins over the view style.
                If Me.AppointmentShadowVisible = DefaultableBoolean.True Then
                    Return True
                ElseIf Me.AppointmentShadowVisible = DefaultableBoolean.False Then
                    Return False
                Else
                    ' Default resolves to True only for the Office2003 and VisualStudio2005 view
                    ' styles and to False for every other style.
                    Select Case Me.CalendarLook.ViewStyle
                        Case ViewStyle.Office2003, ViewStyle.VisualStudio2005
                            Return True
                        Case Else
                            Return False
                    End Select
                End If
            End Get
        End Property

        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraDayView_P_CurrentTimeIndicatorVisible")> _
        Public Property CurrentTimeIndicatorVisible() As DefaultableBoolean
            Get
                Return Me._currentTimeIndicatorVisible
            End Get
            Set(ByVal value As DefaultableBoolean)
                If value <> Me._currentTimeIndicatorVisible Then
                    Me._currentTimeIndicatorVisible = value
                    Me.NotifyPropChange(PropertyIds.CurrentTimeIndicatorVisible)
                    ' After the setting changes, VerifyCurrentTimeIndicatorVisibility is called
                    ' before the elements are dirtied so the indicator's state matches the new
                    ' setting.
                    Me.VerifyCurrentTimeIndicatorVisibility()
                    '
                    '	To redraw UI element
                    '
                    If Not Me.ControlUIElement Is Nothing Then
                        Me.ControlUIElement.DirtyChildElements(True)
                    End If
                End If
            End Set
        End Property

        Protected Function ShouldSerializeCurrentTimeIndicatorVisible() As Boolean
            Return Me._currentTimeIndicatorVisible <> DefaultableBoolean.Default
        End Function

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetCurrentTimeIndicatorVisible()
            Me.CurrentTimeIndicatorVisible = DefaultableBoolean.Default
        End Sub

        ''' <summary>
        ''' Same resolution rule as AppointmentShadowVisibleResolved: explicit values win, and
        ''' Default is True only for Office2003 and VisualStudio2005.
        ''' </summary>
        <Browsable(False), _
            DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property CurrentTimeIndicatorVisibleResolved() As Boolean
            Get
                If Me.CurrentTimeIndicatorVisible = DefaultableBoolean.True Then
                    Return True
                ElseIf Me.CurrentTimeIndicatorVisible = DefaultableBoolean.False Then
                    Return False
                Else
                    Select Case Me.CalendarLook.ViewStyle
                        Case ViewStyle.Office2003, ViewStyle.VisualStudio2005
                            Return True
                        Case Else
                            Return False
                    End Select
                End If
            End Get
        End Property

        <LocalizedCategory("LC_Appearance"), _
                    LocalizedDescription("LD_UltraDayView_P_DayTextFormat")> _
                Public Property DayTextFormat() As String
            Get
                Return Me._dayTextFormat
            End Get
            Set(ByVal value As String)
                ' VB string comparison, so Nothing and String.Empty count as the same format.
                If Me._dayTextFormat <> value Then
                    Me._dayTextFormat = value
                    Me.NotifyPropChange(PropertyIds.DayTextFormat)
                    '
                    '	To redraw UI element
                    '
                    If Not Me.ControlUIElement Is Nothing Then
                        Me.ControlUIElement.DirtyChildElements(True)
                    End If
                End If
            End Set
        End Property

        Protected Function ShouldSerializeDayTextFormat() As Boolean
            ' Guards against Nothing explicitly because, unlike the label properties, the getter
            ' does not normalize the stored value.
            Return Me._dayTextFormat IsNot Nothing AndAlso Me._dayTextFormat.Length > 0
        End Function

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetDayTextFormat()
            Me.DayTextFormat = String.Empty
        End Sub

        <LocalizedCategory("LC_Appearance"), _
            LocalizedDescription("LD_UltraDayView_P_TimeSlotDescriptorLabelStyle"), _
            DefaultValue(Infragistics.Win.UltraWinSchedule.TimeSlotDescriptorLabelStyle.[Default])> _
        Public Property TimeSlotDescriptorLabelStyle() As TimeSlotDescriptorLabelStyle
            Get
                Return Me._timeSlotDescriptorLabelStyle
            End Get
            Set(ByVal value As TimeSlotDescriptorLabelStyle)
                If Me._timeSlotDescriptorLabelStyle <> value Then
                    ' Undefined enum values are rejected only when they differ from the current
                    ' value.
                    If Not [Enum].IsDefined(GetType(Infragistics.Win.UltraWinSchedule.TimeSlotDescriptorLabelStyle), value) Then
                        Throw New System.ArgumentException()
                    End If

                    Me._timeSlotDescriptorLabelStyle = value
                    ' The label style affects how wide the descriptor area must be, so its width
                    ' is remeasured as well as the child elements dirtied.
                    Me.TimeSlotDescriptorAreaMetrics.WidthDirty = True
                    Me.ControlUIElement.DirtyChildElements()
                    Me.NotifyPropChange(PropertyIds.TimeSlotDescriptorLabelStyle)
                End If
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
            Browsable(False)> _
        Public ReadOnly Property TimeSlotDescriptorLabelStyleResolved() As TimeSlotDescriptorLabelStyle
            Get
                ' Explicit styles are returned unchanged; only Default is resolved.
                Select Case Me._timeSlotDescriptorLabelStyle
                    Case Infragistics.Win.UltraWinSchedule.TimeSlotDescriptorLabelStyle.[Default]
                        ' Default resolves by the time slot interval: an interval whose enum value
                        ' is below Minutes30 labels every slot, any other interval labels hours
                        ' only.
                        If Me._timeSlotInterval < Infragistics.Win.UltraWinSchedule.TimeSlotInterval.Minutes30 Then
                            Return Infragistics.Win.UltraWinSchedule.TimeSlotDescriptorLabelStyle.EveryTimeSlot
                        Else
                            Return Infragistics.Win.UltraWinSchedule.TimeSlotDescriptorLabelStyle.HourOnly
                        End If
                    Case Else
                        Return Me._timeSlotDescriptorLabelStyle
                End Select
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property DefaultWorkingHourTimeSlotBackColor() As Color
            Get
                Dim backColor As Color = Color.Empty

                ' The default working-hour back color depends on the calendar look's view style,
                ' with a fixed RGB color for every other style.
                Select Case Me.CalendarLook.ViewStyle
                    Case ViewStyle.Office2003
                        backColor = Infragistics.Win.Scheduler.Outlook2003Colors.WorkingHourTimeSlotBackColor
                    Case ViewStyle.VisualStudio2005
                        backColor = Infragistics.Win.VisualStudio2005ColorTable.Colors.DockManagerTabAreaGradientLight
                    Case Else
                        backColor = Color.FromArgb(255, 255, 191)
                End Select

                Return backColor
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property DefaultNonWorkingHourTimeSlotBackColor() As Color
            Get
                Dim backColor As Color = Color.Empty

                ' Same view-style switch as the working-hour color, using the non-working-hour
                ' entries and its own fixed fallback color.
                Select Case Me.CalendarLook.ViewStyle
                    Case ViewStyle.Office2003
                        backColor = Infragistics.Win.Scheduler.Outlook2003Colors.NonWorkingHourTimeSlotBackColor
                    Case ViewStyle.VisualStudio2005
                        backColor = Infragistics.Win.VisualStudio2005ColorTable.Colors.DockManagerTabAreaGradientDark
                    Case Else
                        backColor = Color.FromArgb(181, 181, 0)
                End Select

                Return backColor
            End Get
        End Property


#End Region 'Properties

#Region "Methods"
#Region "Action-Related Methods"
        ' Turn off the obsolete warning. I don't want to change or remove the method, but I want it to show as obsolete.
#Disable Warning BC40001 ' Type or member is obsolete

#Region "PerformAction / PerformKeyAction"

        ''' <summary>
        ''' Performs an <see cref="UltraDayViewAction"/>
        ''' </summary>
        ''' <param name="actionCode">The action to be performed.  This should be of type 
        ''' <see cref="UltraDayViewAction"/></param>
        ''' <returns>True if the action was performed. Otherwise, False.</returns>
        ''' <seealso cref="UltraDayViewAction"/>
        ''' <seealso cref="PerformKeyAction"/>
        Public Overridable Function PerformAction(ByVal actionCode As UltraDayViewAction) As Boolean
            ' A programmatic action is treated as a key action with neither Shift nor Control
            ' held, so it also passes the mapping check and raises the before/after events.
            Return Me.PerformKeyAction(actionCode, False, False)
        End Function

        ''' <summary>
        ''' Dispatches an already-approved action to the helper that carries it out; the Boolean
        ''' result says whether the action took effect.
        ''' </summary>
        Private Function PerformKeyActionHelper(ByVal actionCode As UltraDayViewAction, ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            '
            '	Force off the shift and control flags if the active owner is locked.
            '
            If Me.ActiveOwnerLocked Then
                shift = False
                control = False
            End If

            Select Case actionCode
                Case UltraDayViewAction.NextTimeSlot
                    Return Me.PerformActionNextTimeSlot(shift, control)

                Case UltraDayViewAction.PreviousTimeSlot
                    Return Me.PerformActionPreviousTimeSlot(shift, control)

                Case UltraDayViewAction.SameTimeSlotNextDay
                    Return Me.PerformActionSameTimeSlotNextDay(shift, control)

                Case UltraDayViewAction.SameTimeSlotPreviousDay
                    Return Me.PerformActionSameTimeSlotPreviousDay(shift, control)

                Case UltraDayViewAction.FirstWorkingHourTimeSlot
                    Return Me.PerformActionWorkingHourTimeSlot(True, shift, control)

                Case UltraDayViewAction.LastWorkingHourTimeSlot
                    Return Me.PerformActionWorkingHourTimeSlot(False, shift, control)

                Case UltraDayViewAction.PageUp
                    Return Me.PerformActionPageUp(shift, control)

                Case UltraDayViewAction.PageDown
                    Return Me.PerformActionPageDown(shift, control)

                Case UltraDayViewAction.NextVisibleDay
                    Return Me.PerformActionNextVisibleDay(shift, control)

                Case UltraDayViewAction.PreviousVisibleDay
                    Return Me.PerformActionPreviousVisibleDay(shift, control)

                Case UltraDayViewAction.DeleteSelectedAppointments
                    Return Me.PerformActionDeleteSelectedAppointments(shift, control)

                Case UltraDayViewAction.EndCurrentEditSaveChanges
                    ' Ends the in-place edit keeping changes; reports success even if no edit was
                    ' active.
                    Me.InPlaceApptEditManager.EndCurrentEdit(True)
                    Return True

                Case UltraDayViewAction.EndCurrentEditDiscardChanges
                    Me.InPlaceApptEditManager.EndCurrentEdit(False)
                    Return True

                Case UltraDayViewAction.EnterEditMode
                    ' With no selected appointment there is nothing to edit, so the action reports
                    ' failure.
                    If Me.CalendarInfo.SelectedAppointments.Count = 0 Then
                        Return False
                    End If

                    ' Only the first selected appointment is edited; its start and end are reduced
                    ' to dates for the day comparison.
                    Dim appt As Appointment = Me.CalendarInfo.SelectedAppointments(0)
                    Dim apptStartDate As Date = appt.StartDateTime.Date
                    Dim apptEndDate As Date = appt.EndDateTime.Date

                    ' Visible days are scanned in order and the first whose date lies between the
                    ' appointment's start and end dates, both inclusive, is the day on which the
                    ' edit starts.
                    For Each vDay As VisibleDay In Me.VisibleDays
                        Dim vDate As Date = vDay.Date

                        ' check visible date range
                        If vDate < apptStartDate OrElse vDate > apptEndDate Then
                            Continue For
                        End If
                        ' Starts in-place editing of the appointment on that visible day; the
                        ' method returns True as soon as one day matches.
                        Me.InPlaceApptEditManager.StartEdit( _
                            appt, _
                            vDate, False, False)
                        Return True
                    Next vDay

                    ' Reached when the appointment lies entirely outside the visible days.
                    Return False

                Case UltraDayViewAction.CreateAppointmentAndEnterEditMode
                    Dim info As UltraCalendarInfo = Me.CalendarInfo
                    ' create NEW appt
                    Dim appt As Appointment = Nothing
                    ' The new appointment comes from the current selection: a time slot range
                    ' gives a timed appointment, a selection of visible days gives an all-day
                    ' event, and neither leaves appt as Nothing.
                    If (Me.CurrentState And UltraDayViewState.TimeSlotSelected) = UltraDayViewState.TimeSlotSelected Then
                        ' The selected range's end is the last minute it covers, so one minute is
                        ' added: a selection ending at 9:29 gives an appointment ending at 9:30.
                        appt = New Appointment(Me.CalendarInfo, _
                            Me._selectedTimeSlotRange.StartDateTime, Me._selectedTimeSlotRange.EndDateTime.AddMinutes(1), _
                            String.Empty)
                    ElseIf (Me.CurrentState And UltraDayViewState.VisibleDaySelected) = UltraDayViewState.VisibleDaySelected Then
                        ' Spans from the start of the first selected day to the latest time of day
                        ' on the last selected day.
                        Dim startDate As Date = Me.SelectedVisibleDays(0).Date.Date
                        Dim endDate As Date = UltraCalendarInfo.ForceLatestTimeOfDay(Me.SelectedVisibleDays(Me.SelectedVisibleDays.Count - 1).Date.Date)
                        ' When the logical day differs from the calendar day, the start is shifted
                        ' by the logical day offset and the end becomes the end of the last day's
                        ' logical extent.
                        If info.IsLogicalDayDifferent Then
                            info.ApplyLogicalDayOffset(startDate)

                            Dim dtDontCare As New DateTime()
                            ' Only the end of the logical day extent is used; the start output
                            ' lands in a throwaway variable.
                            info.GetLogicalDayExtent(endDate, dtDontCare, endDate)
                        End If

                        appt = New Appointment(Me.CalendarInfo, startDate, endDate, String.Empty)
                        appt.AllDayEvent = True
                    End If
                    If Not appt Is Nothing Then
                        ' The appointment belongs to the active owner before editing begins.
                        appt.Owner = Me.ActiveOwner

                        ' Finds the first visible day whose calendar day, or logical day extent
                        ' when that differs, contains the appointment's start.
                        For Each vDay As VisibleDay In Me.VisibleDays

                            Dim vDate As Date = vDay.Date

                            Dim vDateStart As Date = UltraCalendarInfo.ForceEarliestTimeOfDay(vDate)
                            Dim vDateEnd As Date = UltraCalendarInfo.ForceLatestTimeOfDay(vDate)
                            If info.IsLogicalDayDifferent Then
                                info.GetLogicalDayExtent(vDate, vDateStart, vDateEnd)
                            End If

                            ' see if appt is within visible date range
                            If appt.StartDateTime < vDateStart OrElse appt.StartDateTime > vDateEnd Then
                                ' Days that do not contain the start are skipped; if none does,
                                ' the method falls through to Return False.
                                Continue For
                            End If

                            ' keep these appts so that if cancel button is clicked
                            ' these appts can be removed
                            Me._autoCreatedAppointment = appt

                            Me.InPlaceApptEditManager.StartEdit( _
                                appt, _
                                vDate, False, False)

                            ' If StartEdit did not put the control into edit mode, the
                            ' auto-created appointment is disposed and forgotten so it does not
                            ' linger.
                            If Not Me.IsInEditMode AndAlso Not Me._autoCreatedAppointment Is Nothing Then
                                Me._autoCreatedAppointment.Dispose()
                                Me._autoCreatedAppointment = Nothing
                            End If
                            Return True
                        Next vDay
                    End If

                    ' Also reached when no selection state produced an appointment.
                    Return False

                Case UltraDayViewAction.SameTimeSlotNextColumn
                    Return Me.PerformActionSameTimeSlotNextColumn(shift, control)

                Case UltraDayViewAction.SameTimeSlotPreviousColumn
                    Return Me.PerformActionSameTimeSlotPreviousColumn(shift, control)

                Case UltraDayViewAction.NextColumn
                    Return Me.PerformActionNextColumn(shift, control)

                Case UltraDayViewAction.PreviousColumn
                    Return Me.PerformActionPreviousColumn(shift, control)

                Case UltraDayViewAction.SameTimeSlotsNextDayForSelectedAppointments, UltraDayViewAction.SameTimeSlotsPreviousDayForSelectedAppointments
                    ' Turns the selected appointments into a time slot range, moves that range one
                    ' day, then clears the appointment selection.
                    If Me.CalendarInfo.SelectedAppointments.Count > 0 Then
                        Dim selApps As SelectedAppointmentsCollection = Me.CalendarInfo.SelectedAppointments

                        'Selected apps sorted already sort by start of appt
                        Dim startDT As Date = selApps(0).StartDateTime
                        ' MBS 11/10/07
                        'BR27954 - Fixed an off-by-one error
                        Dim endDT As DateTime = selApps(selApps.Count - 1).EndDateTime
                        ' The range runs from the first appointment's start to one minute before
                        ' the last appointment's end, because range ends are inclusive minutes: an
                        ' end of 11:00 selects through 10:59.
                        Me.SelectedTimeSlotRange.SetRange(startDT, endDT.AddMinutes(-1))

                        If actionCode = UltraDayViewAction.SameTimeSlotsNextDayForSelectedAppointments Then
                            Me.PerformActionSameTimeSlotNextDay(shift, control)
                        Else
                            Me.PerformActionSameTimeSlotPreviousDay(shift, control)
                        End If

                        ' MBS 1/16/09 - TFS12093
                        selApps.Clear()
                    End If
                    ' Exit Select skips to the final Return False, so these two actions report
                    ' False even after the range has moved.
                    Exit Select

                ' JHD 10/24/06 - BR16774 use the last appointment as the one to be changed rather than everyone of them
                Case UltraDayViewAction.PreviousTimeSlotForFirstSelectedAppointment, UltraDayViewAction.NextTimeSlotForLastSelectedAppointment
                    ' Selects a single time slot next to the first or last selected appointment
                    ' and moves it one slot outward, then clears the appointment selection.
                    If Me.CalendarInfo.SelectedAppointments.Count > 0 Then
                        Dim selApps As SelectedAppointmentsCollection = Me.CalendarInfo.SelectedAppointments

                        ' get the dates into local vars so we are not thrashing with property calls
                        Dim interval As Integer = Me.TimeSlotInterval

                        ' MBS 3/26/08 - BR31879
                        Dim incModifier As Double
                        ' The minute adjustment depends on the interval: -1 for Minutes15, 0 for
                        ' Minutes5 and -2 for every other interval; it backs an end time off into
                        ' the last slot the appointment occupies.
                        Select Case interval
                            Case TimeSlotInterval.Minutes15
                                incModifier = -1
                            Case TimeSlotInterval.Minutes5
                                incModifier = 0
                            Case Else
                                incModifier = -2
                        End Select

                        Dim leadSlot As Date
                        Dim lagSlot As Date

                        ' MBS 8/14/08 - BR35229
                        ' Reverted this change, as it was causing the opposite problem of BR31879 -- technically, the appointment
                        ' can start at the previous timeslot.
                        If actionCode = UltraDayViewAction.PreviousTimeSlotForFirstSelectedAppointment Then
                            leadSlot = selApps(0).StartDateTime
                        Else
                            ' Moving forward starts from the last appointment's end plus the
                            ' adjustment: an end of 10:30 with a 30-minute interval gives 10:28,
                            ' inside the 10:00 slot.
                            leadSlot = selApps(selApps.Count - 1).EndDateTime.AddMinutes(incModifier)
                        End If

                        ' get the time bounds for the date we are trying to set
                        lagSlot = Me.VisibleDays(0).Date
                        ' The upper bound is midnight after the last visible day plus the same
                        ' adjustment (1440 minutes being one day).
                        Dim nonLagSlot As Date = (Me.VisibleDays(Me.VisibleDays.Count - 1).Date.AddMinutes(1440 + incModifier))

                        ' make sure lagSlot and nonLagSlot are in reference to the same 24 hour period if they are not add the logical day offset
                        If Me.CalendarInfo.IsLogicalDayDifferent Then
                            ' With a logical day offset both bounds move: the lower one by the
                            ' offset, the upper one to the end of the last visible day's logical
                            ' extent plus the adjustment.
                            lagSlot = lagSlot.Add(Me.CalendarInfo.LogicalDayOffset)
                            Dim tmpDT As Date = Me.VisibleDays(Me.VisibleDays.Count - 1).Date
                            Dim dtDontCare As New DateTime()
                            Me.CalendarInfo.GetLogicalDayExtent(tmpDT, dtDontCare, tmpDT)
                            nonLagSlot = tmpDT.AddMinutes(incModifier)
                        End If

                        ' Both bounds are exclusive; a lead time at or before the start of the
                        ' first visible day or at or beyond the upper bound reports failure and
                        ' keeps the appointment selection.
                        If leadSlot <= lagSlot OrElse leadSlot >= nonLagSlot Then
                            Return False
                        End If

                        ' Collapses the selection to the single slot containing the lead time
                        ' before stepping.
                        Me.SelectedTimeSlotRange.SetRange(leadSlot, leadSlot)
                        If actionCode = UltraDayViewAction.PreviousTimeSlotForFirstSelectedAppointment Then
                            ' Steps back only when a previous slot exists; at index 0 the
                            ' selection simply stays on the lead slot.
                            If Me.SelectedTimeSlotRange.StartDateTimeSlotIndex > 0 Then
                                Me.PerformActionPreviousTimeSlot(shift, control)
                            End If
                        Else
                            ' Steps forward only for intervals above Minutes5 and when the
                            ' selected slot is not the last one.
                            If interval > TimeSlotInterval.Minutes5 AndAlso _
                            Me.SelectedTimeSlotRange.EndDateTimeSlotIndex < Me.TimeSlots.Count - 1 Then
                                Me.PerformActionNextTimeSlot(shift, control)
                            End If
                        End If

                        ' MBS 1/16/09 - TFS12093
                        selApps.Clear()
                    End If
                    ' Reports True whenever an appointment was selected, whether or not the range
                    ' actually moved.
                    Return True

                Case Else
            End Select

            ' Any action without a handling case here, including the empty Case Else, reports
            ' False.
            Return False
        End Function

        '''<summary>
        ''' Performs an <see cref="UltraDayViewAction"/>
        '''</summary>
        '''<param name="actionCode">The action to be performed.  This should be of type <see cref="UltraDayViewAction"/></param>
        '''<returns>True if the action was performed. Otherwise, False.</returns>
        '''<seealso cref="UltraDayViewAction"/>
        '''<seealso cref="PerformKeyAction"/>
        Public Overridable Function PerformKeyAction(ByVal actionCode As UltraDayViewAction, ByVal shift As Boolean, ByVal control As Boolean) As Boolean

            ' Make sure that the action is allowed with the current state before firing the before event
            If (Not Me.KeyActionMappings.IsActionAllowed(actionCode, Me.CurrentState)) Then
                Return False
            End If

            ' The cancelable before event is raised only for actions allowed in the current state;
            ' cancelling it skips both the action and the after event.
            Dim beforePerformActionArgs As New BeforeDayViewPerformActionEventArgs(actionCode)
            Me.FireEvent(DayViewEventIds.BeforePerformAction, beforePerformActionArgs)
            If beforePerformActionArgs.Cancel Then
                Return False
            End If

            ' The after event is raised whether or not the helper reports the action as performed.
            Dim wasPerformed As Boolean = Me.PerformKeyActionHelper(actionCode, shift, control)

            Dim afterPerformActionArgs As New AfterDayViewPerformActionEventArgs(actionCode)
            Me.FireEvent(DayViewEventIds.AfterPerformAction, afterPerformActionArgs)

            Return wasPerformed
        End Function

#Enable Warning BC40001 ' Type or member is obsolete

#End Region	 'PerformAction

#End Region 'Action-Related Methods		

#Region "EnsureTimeSlotVisible"

        '
        ' Summary of EnsureTimeSlotVisible
        '     Public Function EnsureTimeSlotVisible(ByVal hour As Integer, ByVal minute As Integer, ByVal forceIntoFirstTimeSlot As Boolean) As Boolean
        '     Public Function EnsureTimeSlotVisible(ByVal time As DateTime, ByVal forceIntoFirstTimeSlot As Boolean) As Boolean
        '     Public Function EnsureTimeSlotVisible(ByVal timeSlotIndex As Integer, ByVal forceIntoFirstTimeSlot As Boolean) As Boolean


        Public Function EnsureTimeSlotVisible(ByVal timeSlotIndex As Integer, ByVal forceIntoFirstTimeSlot As Boolean) As Boolean
            ' The index must lie within all time slots, not only the visible ones.
            If timeSlotIndex >= Me.TotalTimeSlots OrElse timeSlotIndex < 0 Then
                Throw New System.ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_75"), SR.GetString("LE_V2_Exception_140"))
            End If

            ' A slot above the visible window, or any slot when forced, becomes the first visible
            ' slot; scrollbar metrics are reset before the scroll position changes.
            If timeSlotIndex < Me.FirstVisibleTimeSlotIndex OrElse forceIntoFirstTimeSlot Then
                Me.ResetTimeSlotScrollbarMetrics()
                Me.FirstVisibleTimeSlotIndex = timeSlotIndex
            Else
                If timeSlotIndex > Me.LastVisibleTimeSlotIndex Then
                    ' must bring this timeSlotIndex into the scrollWindowRegion
                    Me.ResetTimeSlotScrollbarMetrics()
                    ' A slot below the window becomes the last visible row: with 10 visible slots,
                    ' index 25 gives a first visible index of 16, showing 16 through 25.
                    Me.FirstVisibleTimeSlotIndex = timeSlotIndex - Me.TotalVisibleTimeSlots + 1
                Else
                    ' The slot is already visible and no forcing was asked for, so nothing scrolls
                    ' and False is returned.
                    Return False
                End If
            End If

            Return True
        End Function

        Public Function EnsureTimeSlotVisible(ByVal hour As Integer, ByVal minute As Integer, ByVal forceIntoFirstTimeSlot As Boolean) As Boolean
            If hour < 0 OrElse hour > 23 Then
                Throw New System.ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_77"), SR.GetString("LE_V2_Exception_141"))
            End If
            If minute < 0 OrElse minute > 59 Then
                Throw New System.ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_79"), SR.GetString("LE_V2_Exception_142"))
            End If

            ' Only hour and minute carry meaning; the date part is the minimum year, month and
            ' day.
            Dim d As New DateTime(1, 1, 1, hour, minute, 0)
            ' An index that falls outside the time slots makes the index overload throw
            ' ArgumentOutOfRangeException.
            Dim index As Integer = Me.TimeSlots.GetTimeSlotFromTime(d)
            Return Me.EnsureTimeSlotVisible(index, forceIntoFirstTimeSlot)
        End Function

        ''' <summary>
        ''' The time's conversion to a slot index is left to TimeSlots.GetTimeSlotFromTime, with no
        ''' range checks of its own before the index overload runs.
        ''' </summary>
        Public Function EnsureTimeSlotVisible(ByVal time As Date, ByVal forceIntoFirstTimeSlot As Boolean) As Boolean
            Dim index As Integer = Me.TimeSlots.GetTimeSlotFromTime(time)
            Return Me.EnsureTimeSlotVisible(index, forceIntoFirstTimeSlot)
        End Function

#End Region 'EnsureTimeSlotVisible

#Region "GetAppointmentFromPoint"

        ''' <summary>
        ''' Convenience overload that wraps the coordinates in a Point.
        ''' </summary>
        Public Overloads Function GetAppointmentFromPoint(ByVal x As Integer, ByVal y As Integer) As Appointment
            Return GetAppointmentFromPoint(New Point(x, y))
        End Function

        Public Overloads Function GetAppointmentFromPoint(ByVal point As Point) As Appointment
            Dim result As Infragistics.Win.UIElement = Me.GetAppointmentUIElementFromPoint(point)

            ' The hit-tested element is expected to be Nothing, a timed appointment element or an
            ' all-day event element.
            Debug.Assert(result Is Nothing OrElse (TypeOf result Is AppointmentUIElement OrElse TypeOf result Is AllDayEventUIElement))

            If result Is Nothing Then Return Nothing

            ' Exact type comparison, so an element of a type derived from AppointmentUIElement
            ' does not match here.
            If result.GetType() Is GetType(Infragistics.Win.UltraWinSchedule.DayView.AppointmentUIElement) Then
                Return CType(result, AppointmentUIElement).Appointment
            End If

            ' Same exact-type rule for all-day events, whose appointment is read from AllDayEvent.
            If result.GetType Is GetType(Infragistics.Win.UltraWinSchedule.DayView.AllDayEventUIElement) Then
                Return CType(result, Infragistics.Win.UltraWinSchedule.DayView.AllDayEventUIElement).AllDayEvent
            End If

            Return Nothing
        End Function

#End Region 'GetAppointmentFromPoint

#Region "GetTimeSlotFromPoint"

        ''' <summary>
        ''' Wraps the coordinates in a Point and forwards to the Point overload.
        ''' </summary>
        Public Overloads Function GetTimeSlotFromPoint(ByVal x As Integer, ByVal y As Integer) As TimeSlot
            Return GetTimeSlotFromPoint(New Point(x, y))
        End Function

#End Region 'GetTimeSlotFromPoint

#End Region 'Methods

    End Class

End Namespace
