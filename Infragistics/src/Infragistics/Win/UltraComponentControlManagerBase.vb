' Holds the display settings and element filters that a group of managed controls share, and
' broadcasts changes to those controls through four abstract hooks that a subclass must implement.
' Each property setter first checks whether the value actually changed. It then stores the value,
' asks the subclass to repaint, rebuild, show/hide or enable/disable its controls, and reports the
' change through NotifyPropChange. The private IUltraControl members expose the same state
' read-only to element code, and route element mouse enter/leave notifications into the two public
' events. BeginUpdate and EndUpdate only toggle a flag, and EndUpdate can trigger a repaint.
Imports System.ComponentModel

Namespace Infragistics.Win

    ''' <summary>
    ''' Abstract ComponentUI base class
    ''' </summary>
    <Designer(GetType(Infragistics.Win.Design.UltraComponentManagerDesigner), GetType(System.ComponentModel.Design.IDesigner))> _
    Public MustInherit Class UltraComponentControlManagerBase
        Inherits UltraComponentBase
        Implements IUltraControl

#Region "Fields"

        ''' <summary>
        ''' Keys into the inherited Events handler list, one object per event. Because they are
        ''' Shared, every instance uses the same key object, and each instance's list holds its own
        ''' handlers under that key.
        ''' </summary>
        Private Shared ReadOnly EVENT_MOUSEENTERELEMENT As New Object()
        Private Shared ReadOnly EVENT_MOUSELEAVEELEMENT As New Object()

        ''' <summary>
        ''' These four filter fields start as Nothing, meaning no filter is installed; the setters
        ''' below compare by reference, so only a different instance causes a repaint and
        ''' notification.
        ''' </summary>
        Private m_drawFilter As IUIElementDrawFilter = Nothing
        Private m_cursorFilter As IUIElementCursorFilter = Nothing
        Private m_creationFilter As IUIElementCreationFilter = Nothing
        Private m_drawString As IDrawString = Nothing
        Private m_flatMode As Boolean = False
        Private m_supportThemes As Boolean = True
        ''' <summary>
        ''' A single Boolean rather than a counter, so BeginUpdate calls do not nest. One EndUpdate
        ''' clears it no matter how many BeginUpdate calls came before.
        ''' </summary>
        Private updating As Boolean = False
        Private m_alphaBlendEnabled As Boolean = True
        Private m_visible As Boolean = True
        ''' <summary>
        ''' This default must match the value ShouldSerializeCursor compares against and ResetCursor
        ''' restores, or the designer would persist an unchanged cursor.
        ''' </summary>
        Private m_cursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursors.Default
        Private m_enabled As Boolean = True
        ''' <summary>
        ''' Kept in step with m_alphaBlendEnabled only when AlphaBlendEnabled is set. True maps to
        ''' Optimized, which is also this field's initial value, so the two defaults agree.
        ''' </summary>
        Private m_alphaBlendMode As Infragistics.Win.AlphaBlendMode = Infragistics.Win.AlphaBlendMode.Optimized

#End Region

#Region "Constructor for Control Level ComponentUIs"

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Protected Sub New()
        End Sub
#End Region

#Region "Abstract Methods that must be implemented when inherited"

        ''' <summary>
        ''' The property setters drive these hooks. Appearance, alpha-blend and filter changes call
        ''' InvalidateControls, FlatMode calls DirtyChildElements, Visible calls
        ''' ChangeControlsVisibleState and Enabled calls ChangeControlsEnabledState. Each runs once
        ''' per real change, never when the new value equals the old one.
        ''' </summary>
        Protected MustOverride Sub InvalidateControls()
        Protected MustOverride Sub DirtyChildElements()
        Protected MustOverride Sub ChangeControlsVisibleState()
        Protected MustOverride Sub ChangeControlsEnabledState()

#End Region

#Region "Methods that are overideable"

        ''' <summary>
        ''' Occurs when an element is entered
        ''' </summary>
        <LocalizedCategory("LC_Mouse")> _
        <LocalizedDescription("LD_UltraComponentControlManagerBase_E_MouseEnterElement")> _
        Public Custom Event MouseEnterElement As UIElementEventHandler
            AddHandler(ByVal value As UIElementEventHandler)
                ' Stores the handler in the component's handler list under the shared key instead
                ' of in a backing delegate field, so an event with no subscribers costs no
                ' storage.
                Events.AddHandler(EVENT_MOUSEENTERELEMENT, value)
            End AddHandler
            RemoveHandler(ByVal value As UIElementEventHandler)
                Events.RemoveHandler(EVENT_MOUSEENTERELEMENT, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As UIElementEventArgs)
                ' The list holds one combined delegate per key, so invoking it calls every
                ' subscriber in turn. When nothing is subscribed the lookup yields Nothing and the
                ' raise does nothing. The sender is passed through as given, unlike
                ' OnMouseEnterElement, which always passes Me.
                Dim handler As UIElementEventHandler = CType(Events(EVENT_MOUSEENTERELEMENT), UIElementEventHandler)
                If Not handler Is Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Occurs when an element is left
        ''' </summary>
        <LocalizedCategory("LC_Mouse")> _
        <LocalizedDescription("LD_UltraComponentControlManagerBase_E_MouseLeaveElement")> _
        Public Custom Event MouseLeaveElement As UIElementEventHandler
            AddHandler(ByVal value As UIElementEventHandler)
                Events.AddHandler(EVENT_MOUSELEAVEELEMENT, value)
            End AddHandler
            RemoveHandler(ByVal value As UIElementEventHandler)
                Events.RemoveHandler(EVENT_MOUSELEAVEELEMENT, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As UIElementEventArgs)
                ' Same lookup-and-invoke pattern as MouseEnterElement, keyed by the leave-event
                ' object.
                Dim handler As UIElementEventHandler = CType(Events(EVENT_MOUSELEAVEELEMENT), UIElementEventHandler)
                If Not handler Is Nothing Then
                    handler(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Returns the selection manager for this UI class
        ''' </summary>
        ''' <returns>Return value</returns>
        Protected Overridable Function GetSelectionManager() As ISelectionManager
            ' The default looks for a selection manager on this object itself. A subclass that
            ' implements ISelectionManager is returned as its own manager, any other returns
            ' Nothing, and an override can supply a separate object.
            ' IUltraControl.SelectionManager reads its value from here.
            If TypeOf Me Is ISelectionManager Then
                Return CType(Me, ISelectionManager)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Fires the MouseEnterElement event
        ''' </summary>
        ''' <param name="e">Event arguments</param>
        Protected Overridable Sub OnMouseEnterElement(ByVal e As UIElementEventArgs)
            ' Reached from IUltraControl.FireMouseEnterElement, so subclasses overriding this
            ' method can react before or instead of the event. Handlers always see this manager as
            ' the sender, not the element.
            Dim handler As UIElementEventHandler = CType(Events(EVENT_MOUSEENTERELEMENT), UIElementEventHandler)
            If Not handler Is Nothing Then
                handler(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Fires the MouseLeaveElement event
        ''' </summary>
        ''' <param name="e">Event arguments</param>
        Protected Overridable Sub OnMouseLeaveElement(ByVal e As UIElementEventArgs)
            ' Mirror of OnMouseEnterElement for the leave event, also reached through the
            ' IUltraControl fire method.
            Dim handler As UIElementEventHandler = CType(Events(EVENT_MOUSELEAVEELEMENT), UIElementEventHandler)
            If Not handler Is Nothing Then
                handler(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Delays the re-drawing
        ''' </summary>
        ''' <remarks>use EndUpdate() method when finished</remarks>
        Public Overridable Sub BeginUpdate()
            ' Only raises the flag. Nothing in this class suppresses painting by itself; the
            ' property setters here still call their hooks while the flag is set, and subclasses
            ' can read IsUpdating to hold off work.
            Me.updating = True
        End Sub

        ''' <summary>
        ''' Re-enables drawing after BeginUpdate() 
        ''' </summary>
        Public Sub EndUpdate()
            ' The parameterless form always repaints, equivalent to EndUpdate(True).
            Me.EndUpdate(True)
        End Sub

        ''' <summary>
        ''' Re-enables drawing after BeginUpdate() 
        ''' </summary>
        ''' <param name="invalidate">False to prevent redraw</param>
        Public Overridable Sub EndUpdate(ByVal invalidate As Boolean)
            ' The flag is cleared before InvalidateControls runs, so a subclass that checks
            ' IsUpdating during that repaint sees drawing as resumed. Passing False leaves the
            ' controls unrepainted until something else invalidates them.
            Me.updating = False
            If invalidate Then
                Me.InvalidateControls()
            End If
        End Sub

        ''' <summary>
        ''' Called when a Managed control is initialized.
        ''' </summary>
        ''' <param name="control">The control being initialized.</param>
        Friend Sub InternalManagedControlInitialized(ByVal control As System.Windows.Forms.Control)
            ' A Friend entry point so other code in this assembly can trigger the overridable
            ' protected hook, which is empty by default, without making that hook public.
            Me.ManagedControlInitialized(control)
        End Sub

        ''' <summary>
        ''' Called when a Managed control is initialized.
        ''' </summary>
        ''' <param name="control">The control being initialized.</param>
        Protected Overridable Sub ManagedControlInitialized(ByVal control As System.Windows.Forms.Control)
        End Sub

        ''' <summary>
        ''' Returns True if drawing is suspended
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property IsUpdating() As Boolean
            Get
                ' Hidden from the property grid and from serialization because it is runtime
                ' state, not a setting.
                Return Me.updating
            End Get
        End Property

#End Region

#Region "Ultra Control Properties"

        ''' <summary>
        ''' Gets or sets flat mode for control ui elements
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraComponentControlManagerBase_P_FlatMode")> _
        <DefaultValue(False)> _
        Public Property FlatMode() As Boolean
            Get
                Return Me.m_flatMode
            End Get
            Set(ByVal value As Boolean)
                ' Flat mode changes the shape of elements, not only their painting, so the setter
                ' calls DirtyChildElements instead of InvalidateControls. For example, setting
                ' True when already True returns with no hook call and no notification.
                If value <> Me.m_flatMode Then
                    Me.m_flatMode = value

                    Me.DirtyChildElements()
                    Me.NotifyPropChange(UltraControlPropIds.FlatMode)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets whether ui elements can have themes applied to them
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <DefaultValue(True)> _
        <LocalizedDescription("LD_UltraComponentControlManagerBase_P_SupportThemes")> _
        Public Property SupportThemes() As Boolean
            Get
                Return Me.m_supportThemes
            End Get
            Set(ByVal value As Boolean)
                ' Early return on an unchanged value, so redundant assignments cause no repaint.
                ' Otherwise the control is repainted and the SupportThemes id is reported.
                If value = Me.m_supportThemes Then
                    Return
                End If

                Me.m_supportThemes = value


                Me.InvalidateControls()
                Me.NotifyPropChange(UltraControlPropIds.SupportThemes)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the cursor that is passed to beforeCursor event for ui elements
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraComponentControlManagerBase_P_Cursor")> _
        Public Property Cursor() As System.Windows.Forms.Cursor
            Get
                Return Me.m_cursor
            End Get
            Set(ByVal value As System.Windows.Forms.Cursor)
                ' Unlike the other setters, this one neither compares, repaints nor notifies.
                ' Elements pick up the new cursor through IUltraControl.DefaultCursor the next
                ' time they ask for it.
                Me.m_cursor = value
            End Set
        End Property

        ''' <summary>
        ''' Determines if the Cursor property should be serialized
        ''' </summary>
        ''' <returns>True if the Cursor property has been changed from its default value and should be serializedFalse if the Cursor property has not been changed from its default value and should not be serialized.</returns>
        Protected Function ShouldSerializeCursor() As Boolean
            ' Designer convention paired with ResetCursor: the cursor is written to generated code
            ' only when it differs from Cursors.Default.
            Return Me.m_cursor <> System.Windows.Forms.Cursors.Default
        End Function

        ''' <summary>
        ''' Resets the Cursor property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetCursor()
            ' Assigns through the property rather than the field, so any future setter logic also
            ' applies on reset.
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Sub

        ''' <summary>
        ''' Enables/Disables alphablending on the ui element level 
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        LocalizedCategory("LC_Appearance"), _
         LocalizedDescription("LD_UltraComponentControlManagerBase_P_AlphaBlendEnabled"), _
         DefaultValue(True), _
         Obsolete("The 'AlphaBlendEnabled' property has been deprecated. The 'AlphaBlendMode' property should be used instead.")> _
        Public Overridable Property AlphaBlendEnabled() As Boolean
            Get
                Return Me.m_alphaBlendEnabled
            End Get
            Set(ByVal value As Boolean)
                ' Maps the Boolean onto the mode field. True sets Optimized and False sets
                ' Disabled, so enabling after a custom mode (e.g. disabled, then enabled) lands on
                ' Optimized, not on the earlier mode.
                If Me.m_alphaBlendEnabled <> value Then
                    Me.m_alphaBlendEnabled = value
                    If value Then
                        Me.m_alphaBlendMode = Infragistics.Win.AlphaBlendMode.Optimized
                    Else
                        Me.m_alphaBlendMode = Infragistics.Win.AlphaBlendMode.Disabled
                    End If

                    ' clear the cached image
                    Me.InvalidateControls()

                    ' Reports the AlphaBlendEnabled id even though m_alphaBlendMode also changed,
                    ' so listeners of the AlphaBlendMode id get no separate notice from this
                    ' setter.
                    Me.NotifyPropChange(UltraControlPropIds.AlphaBlendEnabled)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Enables/Disables alphablending on the ui element level 
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
         LocalizedDescription("LD_UltraComponentControlManagerBase_P_AlphaBlendMode"), _
         DefaultValue(Infragistics.Win.AlphaBlendMode.Optimized)> _
        Public Property AlphaBlendMode() As Infragistics.Win.AlphaBlendMode
            Get
                Return Me.m_alphaBlendMode
            End Get
            Set(ByVal value As Infragistics.Win.AlphaBlendMode)
                ' Unchanged values return early. This setter writes only the mode field, so
                ' m_alphaBlendEnabled keeps whatever value it had.
                If Me.m_alphaBlendMode = value Then
                    Return
                End If

                Me.m_alphaBlendMode = value

                ' clear the cached image
                Me.InvalidateControls()

                Me.NotifyPropChange(UltraControlPropIds.AlphaBlendMode)
            End Set
        End Property


        ''' <summary>
        ''' Visible property
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraComponentControlManagerBase_P_Visible")> _
        <DefaultValue(True)> _
        Public Overridable Property Visible() As Boolean
            Get
                Return Me.m_visible
            End Get
            Set(ByVal value As Boolean)
                ' Skips the hook when the value is unchanged. This property reports through
                ' UltraComponentPropIds, not UltraControlPropIds, as Enabled does.
                If value = Me.m_visible Then
                    Return
                End If
                Me.m_visible = value

                Me.ChangeControlsVisibleState()

                Me.NotifyPropChange(UltraComponentPropIds.Visible)
            End Set
        End Property

        ''' <summary>
        ''' Enabled property
        ''' </summary>
        <DefaultValue(True), _
        LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraComponentControlManagerBase_P_Enabled")> _
        Public Property Enabled() As Boolean
            Get
                Return Me.m_enabled
            End Get
            Set(ByVal value As Boolean)
                ' Same guard-store-hook-notify order as Visible. The subclass's
                ' ChangeControlsEnabledState runs after the field is updated, so it can read the
                ' new value from Enabled.
                If value = Me.m_enabled Then
                    Return
                End If
                Me.m_enabled = value

                Me.ChangeControlsEnabledState()

                Me.NotifyPropChange(UltraComponentPropIds.Enabled)
            End Set
        End Property

#End Region

#Region "IUltraControl Interface Requirements"

        ''' <summary>
        ''' Retrieves/Sets the draw filter 
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property DrawFilter() As IUIElementDrawFilter
            Get
                Return Me.m_drawFilter
            End Get
            Set(ByVal Value As IUIElementDrawFilter)
                ' Uses reference identity, so assigning the same filter instance again does
                ' nothing, while assigning Nothing removes the filter and repaints the controls.
                If Not Value Is Me.m_drawFilter Then
                    Me.m_drawFilter = Value

                    ' clear the cached image
                    Me.InvalidateControls()
                    Me.NotifyPropChange(UltraControlPropIds.DrawFilter)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Retrieves/Sets the draw string 
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property DrawString() As IDrawString
            Get
                Return Me.m_drawString
            End Get
            Set(ByVal Value As IDrawString)
                ' Same reference-identity guard as DrawFilter. A change repaints the controls,
                ' since the string-drawing hook affects their output.
                If Not Value Is Me.m_drawString Then
                    Me.m_drawString = Value

                    ' clear the cached image
                    Me.InvalidateControls()
                    Me.NotifyPropChange(UltraControlPropIds.DrawString)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Generic way of adding elements to the UIElement tree
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property CreationFilter() As IUIElementCreationFilter
            Get
                Return Me.m_creationFilter
            End Get
            Set(ByVal Value As IUIElementCreationFilter)
                ' Changing the creation filter repaints through InvalidateControls. It does not
                ' call DirtyChildElements, so element rebuilding depends on what the subclass does
                ' on invalidation.
                If Not Value Is Me.m_creationFilter Then
                    Me.m_creationFilter = Value

                    ' clear the cached image
                    Me.InvalidateControls()
                    Me.NotifyPropChange(UltraControlPropIds.CreationFilter)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Retrieves/Sets the cursor filter 
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property CursorFilter() As IUIElementCursorFilter
            Get
                Return Me.m_cursorFilter
            End Get
            Set(ByVal Value As IUIElementCursorFilter)
                ' Only notifies, without repainting, because a cursor filter affects the mouse
                ' pointer rather than what is drawn.
                If Not Value Is Me.m_cursorFilter Then
                    Me.m_cursorFilter = Value
                    Me.NotifyPropChange(UltraControlPropIds.CursorFilter)
                End If
            End Set
        End Property

        ''' <summary>
        ''' These private explicit implementations give element code read-only access to the same
        ''' state. Each one delegates to the public property, so overrides and setter logic stay in
        ''' one place.
        ''' </summary>
        Private ReadOnly Property IUltraControl_DrawFilter() As IUIElementDrawFilter Implements IUltraControl.DrawFilter
            Get
                Return Me.DrawFilter
            End Get
        End Property

        Private ReadOnly Property IUltraControl_DrawString() As IDrawString Implements IUltraControl.DrawString
            Get
                Return Me.DrawString
            End Get
        End Property

        Private ReadOnly Property IUltraControl_CreationFilter() As IUIElementCreationFilter Implements IUltraControl.CreationFilter
            Get
                Return Me.CreationFilter
            End Get
        End Property

        Private ReadOnly Property IUltraControl_CursorFilter() As IUIElementCursorFilter Implements IUltraControl.CursorFilter
            Get
                Return Me.CursorFilter
            End Get
        End Property

        ''' <summary>
        ''' Delegates to the overridable GetSelectionManager, so subclasses control what elements
        ''' receive here.
        ''' </summary>
        Private ReadOnly Property IUltraControl_SelectionManager() As ISelectionManager Implements IUltraControl.SelectionManager
            Get
                Return Me.GetSelectionManager()
            End Get
        End Property

        ''' <summary>
        ''' The interface name differs from the public FlatMode property, but both read the same
        ''' field.
        ''' </summary>
        Private ReadOnly Property IUltraControl_IsFlatMode() As Boolean Implements IUltraControl.IsFlatMode
            Get
                Return Me.FlatMode
            End Get
        End Property

        Private ReadOnly Property IUltraControl_SupportThemes() As Boolean Implements IUltraControl.SupportThemes
            Get
                Return Me.SupportThemes
            End Get
        End Property

        ''' <summary>
        ''' Element code sees the Cursor property under the DefaultCursor name. Its default is
        ''' Cursors.Default unless a caller assigns another cursor.
        ''' </summary>
        Private ReadOnly Property IUltraControl_DefaultCursor() As System.Windows.Forms.Cursor Implements IUltraControl.DefaultCursor
            Get
                Return Me.Cursor
            End Get
        End Property

        ''' <summary>
        ''' Interface entry points from element code; they forward to the overridable On methods, so
        ''' any override in a subclass also sees events coming from elements.
        ''' </summary>
        Private Sub IUltraControl_FireMouseEnterElement(ByVal e As UIElementEventArgs) Implements IUltraControl.FireMouseEnterElement
            Me.OnMouseEnterElement(e)
        End Sub

        Private Sub IUltraControl_FireMouseLeaveElement(ByVal e As UIElementEventArgs) Implements IUltraControl.FireMouseLeaveElement
            Me.OnMouseLeaveElement(e)
        End Sub

#End Region

    End Class

End Namespace
