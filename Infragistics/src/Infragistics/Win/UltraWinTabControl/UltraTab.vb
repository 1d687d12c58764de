Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Globalization
Imports System.Reflection
Imports System.Text
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinTabControl

#Region "UltraTab"

    ''' <summary>
    ''' Represents a single tab in UltraTabControlBase derived controls.
    ''' </summary>
    <TypeConverter(GetType(UltraTab.UltraTabTypeConverter))>
    Public Class UltraTab
        Inherits KeyedSubObjectBase
        Implements UltraWinTabs.ITabItem

        Private _tabControl As UltraTabControlBase
        Private selectedWhenSerialized As Boolean
        Private _isAddRow As Boolean
        Private _index As Integer
        Private _fixedWidth As Integer

        Private appearanceHolder As AppearanceHolder
        Private activeAppearanceHolder As AppearanceHolder
        Private clientAreaAppearanceHolder As AppearanceHolder
        Private hotTrackAppearanceHolder As AppearanceHolder
        Private selectedAppearanceHolder As AppearanceHolder

        Private _excludedSharedControls As SharedControlsCollection

        Private _tabPage As UltraTabPageControl

        Private _listObject As Object
        Private _listIndex As Integer

        Private _cachedVisibleIndex As Integer

        Private _visibleOrderSerializer As UltraTabVisibleOrderSerializer

        Private tabItemTag As Object

        Private _visibleIndex As Integer = -1

        Private _allowMoving As DefaultableBoolean = DefaultableBoolean.Default
        Private _enabled As Boolean = True
        Private _text As String = Nothing
        Private _toolTipText As String = String.Empty
        Private _visible As Boolean = True

        ''' <summary>
        ''' Creates an instance of UltraTab.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Special constructor used for backward compatibility. This mainly serves as a workaround since
        ''' designer serializer considers any properties/methods that have <b>Obsolete</b> attribute as errors.
        ''' </summary>
        ''' <param name="selected"></param>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub New(selected As Boolean)
            ' Used by designer-generated code through UltraTabTypeConverter for the tab that was
            ' initially selected. The flag waits here until InitControl can apply it.
            Me.selectedWhenSerialized = selected
        End Sub

        ' This is used by the UltraTabScroll tab control when MasterPage is set on individual tabs.
        ' Don't pass in index to the constructor so the UltraTabScroll class has the ability
        ' to decide on the index.
        '
        ''' <summary>
        ''' Creates an instance of UltraTab.
        ''' </summary>
        ''' <param name="tabControl">Apparent owner.</param>
        Friend Sub New(tabControl As UltraTabControlBase)
            ' Set the owner
            '
            Me.InternalSetOwningControl(tabControl)
        End Sub

        ' Overload of the contructor used by UltraTabStripControl.
        '
        Friend Sub New(tabStripControl As UltraTabStripControl, listIndex As Integer)
            ' A null strip produces an unowned tab with the field defaults: list index 0 and
            ' visible index -1.
            If tabStripControl Is Nothing Then
                Return
            End If

            ' Set the owner
            '
            Me.InternalSetOwningControl(tabStripControl)

            ' A bound tab starts with its list, Tabs and visible positions equal. Index and
            ' VisibleIndex correct themselves later through their cache checks.
            Me._listIndex = listIndex
            Me._index = listIndex
            Me._visibleIndex = listIndex

            If tabStripControl.List Is Nothing Then
                Return
            End If
        End Sub

        ''' <summary>
        ''' Creates an instance of UltraTab
        ''' </summary>
        ''' <param name="tabControl">Apparent owner.</param>
        ''' <param name="key">Key</param>
        Friend Sub New(tabControl As UltraTabControlBase, key As String)
            MyBase.New(key)
            ' Set the owner
            '
            Me.InternalSetOwningControl(tabControl)
        End Sub

        ''' <summary>
        ''' Returns the string representation of this object
        ''' </summary>
        ''' <returns>String</returns>
        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder()

            sb.Append("["c)

            ' Format is "[key] - text" or "[index] - text". For example, with an empty key, index
            ' 2 and text "Orders" it gives "[2] - Orders". Only explicitly set text is shown,
            ' never bound text.
            If Me.Key IsNot Nothing AndAlso Me.Key.Length > 0 Then
                sb.Append(Me.Key)
            Else
                sb.Append(Me.Index)
            End If

            sb.Append("]"c)

            If _text IsNot Nothing AndAlso _text.Length > 0 Then
                sb.Append(" - ")
                sb.Append(_text)
            End If

            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Called when the tab is removed from the Tabs collection.
        ''' </summary>
        ''' <param name="collection">The collection from which this instance was removed.</param>
        Protected Overrides Sub OnRemovedFromCollection(collection As KeyedSubObjectsCollectionBase)
            ' The tab-item tag is dropped on removal because it may describe a row or a new item
            ' that no longer belongs to this tab.
            MyBase.OnRemovedFromCollection(collection)

            ' Release our reference to the tagItemTag
            ' since that may represent the item for a row
            ' or newly added item. Otherwise that could represent
            ' stale data.
            Me.tabItemTag = Nothing
        End Sub

        ''' <summary>
        ''' Called when a sub object property changes.
        ''' </summary>
        ''' <param name="propChangeInfo">Property change object that details what caused this event.</param>
        Protected Overrides Sub OnSubObjectPropChanged(propChangeInfo As PropChangeInfo)
            ' Routes a change inside a child object to the property id that owns it, so listeners
            ' see which property changed. Changes from any other source are not forwarded.
            If propChangeInfo.Source Is Me._excludedSharedControls Then
                Me.NotifyPropChange(UltraTabControlPropertyId.ExcludedSharedControls, propChangeInfo)
            ElseIf Me.HasAppearance AndAlso propChangeInfo.Source Is Me.appearanceHolder.RootAppearance Then
                Me.NotifyPropChange(UltraTabControlPropertyId.Appearance, propChangeInfo)
            ElseIf Me.HasHotTrackAppearance AndAlso propChangeInfo.Source Is Me.hotTrackAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(UltraTabControlPropertyId.HotTrackAppearance, propChangeInfo)
            ElseIf Me.HasSelectedAppearance AndAlso Me.selectedAppearanceHolder.RootAppearance Is propChangeInfo.Source Then
                Me.NotifyPropChange(UltraTabControlPropertyId.SelectedAppearance, propChangeInfo)
            ElseIf Me.HasActiveAppearance AndAlso Me.activeAppearanceHolder.RootAppearance Is propChangeInfo.Source Then
                Me.NotifyPropChange(UltraTabControlPropertyId.ActiveAppearance, propChangeInfo)
            ElseIf Me.HasClientAreaAppearance AndAlso Me.clientAreaAppearanceHolder.RootAppearance Is propChangeInfo.Source Then
                Me.NotifyPropChange(UltraTabControlPropertyId.ClientAreaAppearance, propChangeInfo)
            End If
        End Sub

#Region "ITabItem Interface Implementation"

        ''' <summary>
        ''' In design mode every tab can be dragged, whatever AllowMoving says.
        ''' </summary>
        Private ReadOnly Property ITabItem_AllowMoving As Boolean Implements UltraWinTabs.ITabItem.AllowMoving
            Get
                If _tabControl IsNot Nothing AndAlso _tabControl.IsDesignMode Then
                    Return True
                End If

                Select Case _allowMoving
                    Case DefaultableBoolean.True
                        Return True
                    Case DefaultableBoolean.False
                        Return False
                    Case Else
                        ' Default defers to the owner's AllowTabMoving. With no owner the tab
                        ' cannot be moved.
                        Return _tabControl IsNot Nothing AndAlso _tabControl.AllowTabMoving
                End Select
            End Get
        End Property

        Private ReadOnly Property ITabItem_Enabled As Boolean Implements UltraWinTabs.ITabItem.Enabled
            Get
                Return Me.EnabledResolved
            End Get
        End Property

        Private ReadOnly Property ITabItem_FixedWidth As Integer Implements UltraWinTabs.ITabItem.FixedWidth
            Get
                Return Me.FixedWidth
            End Get
        End Property

        Private ReadOnly Property ITabItem_HotTrack As Boolean Implements UltraWinTabs.ITabItem.HotTrack
            Get
                Return _tabControl IsNot Nothing AndAlso _tabControl.HotTrackResolved
            End Get
        End Property

        ''' <summary>
        ''' The tab manager sees the visible position, not the position in Tabs. For example, with
        ''' tab 1 hidden, Tabs index 2 reports 1.
        ''' </summary>
        Private ReadOnly Property ITabItem_Index As Integer Implements UltraWinTabs.ITabItem.Index
            Get
                Return Me.VisibleIndex
            End Get
        End Property

        ''' <summary>
        ''' Space for an image is reserved only if some appearance that can apply to this tab sets
        ''' an Image. Otherwise an empty size is returned and no image slot is laid out.
        ''' </summary>
        Private ReadOnly Property ITabItem_ImageSize As Size Implements UltraWinTabs.ITabItem.ImageSize
            Get
                If _tabControl Is Nothing Then
                    Return Size.Empty
                End If

                Dim imageSize As Size = _tabControl.ImageSize

                ' The tab's own appearances are checked first: normal, hot track, selected and
                ' active.
                If Me.appearanceHolder IsNot Nothing AndAlso Me.appearanceHolder.RootAppearance.HasPropertyBeenSet(AppearancePropFlags.Image) Then
                    Return imageSize
                End If

                If Me.hotTrackAppearanceHolder IsNot Nothing AndAlso Me.hotTrackAppearanceHolder.RootAppearance.HasPropertyBeenSet(AppearancePropFlags.Image) Then
                    Return imageSize
                End If

                If Me.selectedAppearanceHolder IsNot Nothing AndAlso Me.selectedAppearanceHolder.RootAppearance.HasPropertyBeenSet(AppearancePropFlags.Image) Then
                    Return imageSize
                End If

                If Me.activeAppearanceHolder IsNot Nothing AndAlso Me.activeAppearanceHolder.RootAppearance.HasPropertyBeenSet(AppearancePropFlags.Image) Then
                    Return imageSize
                End If

                ' Then the control-wide appearance, hot-track appearance and selected-tab
                ' appearance are checked.
                If _tabControl.HasAppearance AndAlso _tabControl.Appearance.HasPropertyBeenSet(AppearancePropFlags.Image) Then
                    Return imageSize
                End If

                If _tabControl.HasHotTrackAppearance AndAlso _tabControl.HotTrackAppearance.HasPropertyBeenSet(AppearancePropFlags.Image) Then
                    Return imageSize
                End If

                If _tabControl.HasSelectedTabAppearance AndAlso _tabControl.SelectedTabAppearance.HasPropertyBeenSet(AppearancePropFlags.Image) Then
                    Return imageSize
                End If

                Return Size.Empty
            End Get
        End Property

        Private Property ITabItem_Tag As Object Implements UltraWinTabs.ITabItem.Tag
            Get
                Return Me.tabItemTag
            End Get
            Set(value As Object)
                Me.tabItemTag = value
            End Set
        End Property

        Private ReadOnly Property ITabItem_Text As String Implements UltraWinTabs.ITabItem.Text
            Get
                Return Me.Text
            End Get
        End Property

        Private ReadOnly Property ITabItem_ToolTipText As String Implements UltraWinTabs.ITabItem.ToolTipText
            Get
                Return Me.ToolTipText
            End Get
        End Property

        Private ReadOnly Property ITabItem_Visible As Boolean Implements UltraWinTabs.ITabItem.Visible
            Get
                Return Me.VisibleResolved
            End Get
        End Property

        ''' <summary>
        ''' This tab never supplies a custom string drawer.
        ''' </summary>
        Private ReadOnly Property ITabItem_DrawString As IDrawString Implements UltraWinTabs.ITabItem.DrawString
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Argument order differs from the public overloads, where state comes last.
        ''' </summary>
        Private Sub ITabItem_ResolveAppearance(state As UltraWinTabs.TabState, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements UltraWinTabs.ITabItem.ResolveAppearance
            Me.ResolveAppearanceCore(appearance, requestedProps, state)
        End Sub

#End Region ' ITabItem Interface Implementation

#Region "Accessibility Support"

        Private _accessibilityObject As AccessibleObject = Nothing

        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property AccessibilityObject As AccessibleObject Implements Infragistics.Win.UltraWinTabs.ITabItem.AccessibilityObject
            Get
                ' The accessible object is cached once created. Until the tab has an owner this
                ' returns Nothing, and creation is retried on each read.
                If Me._accessibilityObject Is Nothing Then
                    Dim tabControlResolved As UltraTabControlBase = Me.TabControl

                    If tabControlResolved IsNot Nothing Then
                        Me._accessibilityObject = tabControlResolved.CreateTabAccessibilityInstance(Me)
                    End If
                End If

                Return Me._accessibilityObject
            End Get
        End Property

#End Region 'Accessibility Support

#Region "Active"

        ''' <summary>
        ''' Indicates whether the tab is active or not.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">When a tab is active, you can access its corresponding content through either the public <b>TabPage</b> property or, when using programmatic tabs, within the <b>TabSharedControlsPage</b>. Note that accessing controls within an inactive programmatic tab involves temporarily cutting/pasting them within that tab. This takes the control out of its original position and changes its parent and container. As a result, when another tab is activated, its content will be placed in that location within the client area.</p>
        ''' </remarks>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Active As Boolean
            Get
                If _tabControl Is Nothing Then
                    Return False
                End If

                Return _tabControl.ActiveTab Is Me
            End Get
            Set(value As Boolean)
                ' As with Selected, only True is accepted. Activation moves to this tab by making
                ' it the owner's ActiveTab.
                If Not value Then
                    Throw New ArgumentException(SR.GetString("LE_V2_Exception_16"))
                End If

                If _tabControl IsNot Nothing Then
                    _tabControl.ActiveTab = Me
                End If
            End Set
        End Property

#End Region 'Active

#Region "ActiveAppearance"

        ''' <summary>
        ''' Returns or sets the appearance where the properties that are not set in the <b>ActiveAppearance</b> are inherited from parent objects.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The <b>ActiveAppearance</b> provides a means for specifying a separate appearance that is used when the tab is active. If no active appearance is assigned, then the appearance provided by the <b>Appearance</b> object is used instead.</p>
        ''' <seealso cref="AppearanceBase"/>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_UltraTab_P_ActiveAppearance")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Property ActiveAppearance As AppearanceBase
            Get
                ' The holder is created on first read so the designer can edit a sub-property
                ' without first assigning an appearance. HasActiveAppearance reads the holder
                ' directly, so checking it does not create one.
                If Me.activeAppearanceHolder Is Nothing Then
                    Me.activeAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.activeAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' The Appearances collection is reattached on every access. A holder created
                ' before the tab had an owner then picks up the owner's collection.
                If _tabControl IsNot Nothing Then
                    Me.activeAppearanceHolder.Collection = _tabControl.Appearances
                End If

                Return Me.activeAppearanceHolder.Appearance
            End Get
            Set(value As AppearanceBase)
                ' Assigning the appearance already held returns early without a change
                ' notification.
                If Me.activeAppearanceHolder IsNot Nothing AndAlso Me.activeAppearanceHolder.HasAppearance AndAlso
                    value Is Me.activeAppearanceHolder.Appearance Then
                    Return
                End If

                If Me.activeAppearanceHolder Is Nothing Then
                    Me.activeAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.activeAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If _tabControl IsNot Nothing Then
                    Me.activeAppearanceHolder.Collection = _tabControl.Appearances
                End If

                Me.activeAppearanceHolder.Appearance = value
                Me.NotifyPropChange(UltraTabControlPropertyId.ActiveAppearance)
            End Set
        End Property

        ''' <summary>
        ''' Check if the <see cref="ActiveAppearance"/> property has been set
        ''' </summary>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property HasActiveAppearance As Boolean
            Get
                Return Me.activeAppearanceHolder IsNot Nothing AndAlso Me.activeAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Do not call this method directly. it is used internally for VS.NET's design capabilities.
        ''' </summary>
        ''' <returns>Returns a boolean</returns>
        Protected Function ShouldSerializeActiveAppearance() As Boolean
            ' Serialized only if an appearance exists and its holder reports something to write.
            Return Me.HasActiveAppearance AndAlso Me.activeAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the active appearance
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetActiveAppearance()
            If Me.HasActiveAppearance Then
                Me.activeAppearanceHolder.Reset()
                Me.NotifyPropChange(UltraTabControlPropertyId.ActiveAppearance)
            End If
        End Sub

#End Region 'ActiveAppearance

#Region "AllowMoving"

        ''' <summary>
        ''' Indicates whether tabs are moveable via drag and drop. Default value is <b>DefaultableBoolean.Default</b>.
        ''' </summary>
        <LocalizedDescription("LD_UltraTab_P_AllowMoving")>
        <LocalizedCategory("LC_Behavior")>
        Public Property AllowMoving As DefaultableBoolean
            Get
                Return Me._allowMoving
            End Get
            Set(value As DefaultableBoolean)
                If Me._allowMoving <> value Then
                    ' Undefined enum values are rejected. The check runs only when the value
                    ' changes.
                    If Not [Enum].IsDefined(GetType(DefaultableBoolean), value) Then
                        Throw New ArgumentException()
                    End If

                    Me._allowMoving = value
                    Me.NotifyPropChange(UltraTabControlPropertyId.AllowMoving)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Do not call this method directly. it is used internally for VS.NET's design capabilities.
        ''' </summary>
        ''' <returns>Returns a boolean</returns>
        Protected Function ShouldSerializeAllowMoving() As Boolean
            Return DefaultableBoolean.Default <> Me._allowMoving
        End Function

        ''' <summary>
        ''' Resets the AllowMoving property to the default value
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetAllowMoving()
            Me.AllowMoving = DefaultableBoolean.Default
        End Sub

#End Region 'AllowMoving

#Region "Appearance"

        ''' <summary>
        ''' Returns or sets the appearance applied to the <see cref="UltraTab"/>.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The <b>AppearanceObject</b> is derived from <see cref="AppearanceBase"/> and behaves like the other appearance objects in controls that are utilize an <see cref="AppearancesCollection"/>. In other words, when the appearance object is initialized, all of its properties are set to their default values. These values are defined by a member of the <see cref="AppearanceDefault"/> class representing the specific AppearanceData structure.</p>
        ''' <seealso cref="UltraTabControlBase.Appearance"/>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_UltraTab_P_Appearance")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Property Appearance As AppearanceBase
            Get
                ' Lazy creation, as for ActiveAppearance. HasAppearance does not create the
                ' holder.
                If Me.appearanceHolder Is Nothing Then
                    Me.appearanceHolder = New AppearanceHolder()
                    AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If _tabControl IsNot Nothing Then
                    Me.appearanceHolder.Collection = _tabControl.Appearances
                End If

                Return Me.appearanceHolder.Appearance
            End Get
            Set(value As AppearanceBase)
                ' Reassigning the held appearance is a no-op with no notification.
                If Me.appearanceHolder IsNot Nothing AndAlso Me.appearanceHolder.HasAppearance AndAlso
                    value Is Me.appearanceHolder.Appearance Then
                    Return
                End If

                If Me.appearanceHolder Is Nothing Then
                    Me.appearanceHolder = New AppearanceHolder()
                    AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If _tabControl IsNot Nothing Then
                    Me.appearanceHolder.Collection = _tabControl.Appearances
                End If

                Me.appearanceHolder.Appearance = value
                Me.NotifyPropChange(UltraTabControlPropertyId.Appearance)
            End Set
        End Property

        ''' <summary>
        ''' Check if the <see cref="Appearance"/> property has been set
        ''' </summary>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property HasAppearance As Boolean
            Get
                Return Me.appearanceHolder IsNot Nothing AndAlso Me.appearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Do not call this method directly. it is used internally for VS.NET's design capabilities.
        ''' </summary>
        ''' <returns>Returns a boolean</returns>
        Protected Function ShouldSerializeAppearance() As Boolean
            Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the Appearance property to the default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetAppearance()
            If Me.HasAppearance Then
                Me.appearanceHolder.Reset()
                Me.NotifyPropChange(UltraTabControlPropertyId.Appearance)
            End If
        End Sub

#End Region 'Appearance

#Region "ClientAreaAppearance"

        ''' <summary>
        ''' Determines the appearance of the client area of the active tab.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The <b>ClientAreaAppearance</b> is interesting only if a <b>ViewStyle</b> is selected that has a different appearance for the <see cref="UltraTab"/> object and the active <see cref="UltraTab"/> (e.g., <b>ViewStyleOffice2003</b>). This appearance defines the color and image that is displayed for the <b>UltraTabPageControl</b> and the <see cref="UltraTab"/> when the <see cref="UltraTab.Active"/> property is set to True.</p>
        ''' <seealso cref="ActiveAppearance"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTab_P_ClientAreaAppearance")>
        <LocalizedCategory("LC_Appearance")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Property ClientAreaAppearance As AppearanceBase
            Get
                ' Lazy creation, as for the other appearances. The collection is reattached on
                ' each read.
                If Me.clientAreaAppearanceHolder Is Nothing Then
                    Me.clientAreaAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.clientAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If _tabControl IsNot Nothing Then
                    Me.clientAreaAppearanceHolder.Collection = _tabControl.Appearances
                End If

                Return Me.clientAreaAppearanceHolder.Appearance
            End Get
            Set(value As AppearanceBase)
                If Me.clientAreaAppearanceHolder IsNot Nothing AndAlso Me.clientAreaAppearanceHolder.HasAppearance AndAlso
                    value Is Me.clientAreaAppearanceHolder.Appearance Then
                    Return
                End If

                If Me.clientAreaAppearanceHolder Is Nothing Then
                    Me.clientAreaAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.clientAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If _tabControl IsNot Nothing Then
                    Me.clientAreaAppearanceHolder.Collection = _tabControl.Appearances
                End If

                Me.clientAreaAppearanceHolder.Appearance = value
                Me.NotifyPropChange(UltraTabControlPropertyId.ClientAreaAppearance)
            End Set
        End Property

        ''' <summary>
        ''' Check if the <see cref="ClientAreaAppearance"/> property has been set
        ''' </summary>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property HasClientAreaAppearance As Boolean
            Get
                Return Me.clientAreaAppearanceHolder IsNot Nothing AndAlso Me.clientAreaAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Do not call this method directly. it is used internally for VS.NET's design capabilities.
        ''' </summary>
        ''' <returns>Returns a boolean</returns>
        Protected Function ShouldSerializeClientAreaAppearance() As Boolean
            Return Me.HasClientAreaAppearance AndAlso Me.clientAreaAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the ClientAreaAppearance property to the default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetClientAreaAppearance()
            If Me.HasClientAreaAppearance Then
                Me.clientAreaAppearanceHolder.Reset()
                Me.NotifyPropChange(UltraTabControlPropertyId.ClientAreaAppearance)
            End If
        End Sub

#End Region 'ClientAreaAppearance

#Region "Enabled"

        ''' <summary>
        ''' Indicates if the <see cref="UltraTab"/> is enabled or not.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">When the <b>Enabled</b> flag is set to False, the UltraTab is not accessible by the user and is displayed as a disabled <b>UltraTab</b>. This is typically represented by an appearance in which the text is dimmed.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTab_P_Enabled")>
        <LocalizedCategory("LC_Behavior")>
        Public Property Enabled As Boolean
            Get
                ' Only a page of the tab's own is consulted. The shared controls page is common to
                ' programmatic tabs, so its Enabled state says nothing about a single tab.
                If Me._tabPage IsNot Nothing AndAlso Not (TypeOf Me._tabPage Is UltraTabSharedControlsPage) Then
                    If _tabControl IsNot Nothing AndAlso _tabControl.IsDesignMode Then
                        If Me.TabPage IsNot Nothing Then
                            ' In design mode the page's Enabled is read through TypeDescriptor
                            ' rather than Control.Enabled, and the result is copied into _enabled.
                            ' The tab's stored value therefore follows the page.
                            Dim properties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me.TabPage)

                            If properties IsNot Nothing Then
                                Dim accessibilityProperty As PropertyDescriptor = properties("Enabled")

                                If accessibilityProperty IsNot Nothing Then
                                    Me._enabled = DirectCast(accessibilityProperty.GetValue(Me.TabPage), Boolean)
                                    Return Me._enabled
                                End If
                            End If
                        End If

                        Return Me._enabled
                    Else
                        ' At run time the page's Control.Enabled overwrites the stored value.
                        ' Whatever was set on the tab is replaced by the page's current state on
                        ' every read.
                        Me._enabled = DirectCast(Me._tabPage, Control).Enabled
                    End If
                End If

                Return Me._enabled
            End Get
            Set(value As Boolean)
                ' Property synchronization is turned on in case of UltraTabControlBase.
                ' For tab strip we check for the programmatic tabs.
                '
                If _tabControl IsNot Nothing AndAlso _tabControl.Initialized AndAlso
                    Me.TabPage IsNot Nothing AndAlso
                    (Me.Selected OrElse Not (TypeOf Me._tabPage Is UltraTabSharedControlsPage)) Then

                    If _tabControl IsNot Nothing AndAlso _tabControl.IsDesignMode Then
                        Dim properties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me.TabPage)

                        If properties IsNot Nothing Then
                            Dim enabledProperty As PropertyDescriptor = properties("Enabled")

                            If enabledProperty IsNot Nothing Then
                                enabledProperty.SetValue(Me.TabPage, value)
                            End If
                        End If
                    Else
                        DirectCast(Me.TabPage, Control).Enabled = value
                    End If
                End If

                ' The stored value and change notification are updated even when no page was
                ' touched, so an uninitialized control still keeps the value.
                Me.InternalSetEnabled(value)
            End Set
        End Property

        ''' <summary>
        ''' Do not call this method directly. it is used internally for VS.NET's design capabilities.
        ''' </summary>
        ''' <returns>Returns a boolean</returns>
        Protected Function ShouldSerializeEnabled() As Boolean
            If Me.Enabled Then
                Return False
            End If

            ' A disabled tab is normally serialized. While an UltraTabControl reports Serializing
            ' it is not, and per the TabPage setter its enabled state travels with the page
            ' instead.
            Dim t As UltraTabControl = TryCast(_tabControl, UltraTabControl)
            Return t Is Nothing OrElse Not t.Serializing
        End Function

        ''' <summary>
        ''' Resets the enabled property.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetEnabled()
            Me.Enabled = True
        End Sub

        Friend Sub InternalSetEnabled(value As Boolean)
            ' Notifies only on an actual change, so the getters that copy the page's value into
            ' _enabled do not by themselves raise notifications.
            If value <> Me._enabled Then
                Me._enabled = value
                Me.NotifyPropChange(UltraTabControlPropertyId.Enabled)
            End If
        End Sub

#End Region 'Enabled

#Region "ExcludedSharedControls"

        ''' <summary>
        ''' Collection of controls in <see cref="UltraTabControlBase.SharedControlsPage"/> that should not be available for this <see cref="UltraTab"/> object.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The <b>ExcludedSharedControls</b> property can be used to select the controls from <b>UltraTabControlBase.SharedControlsPage</b> that should not be displayed for a specific tab item.</p>
        ''' <seealso cref="SharedControlsCollection"/>
        ''' </remarks>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property ExcludedSharedControls As SharedControlsCollection
            Get
                ' Created on first read, with no control yet. InitControl attaches the tab control
                ' later.
                If Me._excludedSharedControls Is Nothing Then
                    Me._excludedSharedControls = New SharedControlsCollection(Nothing, Me)
                    AddHandler Me._excludedSharedControls.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._excludedSharedControls
            End Get
        End Property

        ''' <summary>
        ''' Method for internal use only, not intended to be called from your code.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Protected Function ShouldSerializeExcludedSharedControls() As Boolean
            ' An empty collection is not serialized, which matches HasExcludedSharedControls.
            If Me._excludedSharedControls IsNot Nothing AndAlso Me._excludedSharedControls.Count > 0 Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Determines if the excluded shared controls collection has been set. If it has not, the ExcludedSharedControls property will return an empty instance of the excluded shared controls collection.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Public ReadOnly Property HasExcludedSharedControls As Boolean
            Get
                Return Me._excludedSharedControls IsNot Nothing AndAlso Me._excludedSharedControls.Count > 0
            End Get
        End Property

#End Region ' ExcludedSharedControls

#Region "FixedWidth"

        ''' <summary>
        ''' Allows setting a fixed with (final width) for the tab. This property is applicable only if the <see cref="UltraTabControlBase.SizingMethod"/> property is set to <b>UseExplicitOrTabBounds</b>.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The <b>FixedWidth</b> determines the absolute width in pixels for the tab.</p>
        ''' <p class="note">This includes the any additional elements, such as the drop-down arrow and elements specified with the <b>Padding</b> property.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_UltraTab_P_FixedWidth")>
        Public Property FixedWidth As Integer
            Get
                Return Me._fixedWidth
            End Get
            Set(value As Integer)
                If value <> Me._fixedWidth Then
                    ' Zero means no fixed width. Negative values throw, but only when they differ
                    ' from the current value.
                    If value < 0 Then
                        Throw New ArgumentException()
                    End If

                    Me._fixedWidth = value
                    Me.NotifyPropChange(UltraTabControlPropertyId.FixedWidth)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Do not call this method directly. it is used internally for VS.NET's design capabilities.
        ''' </summary>
        ''' <returns>Returns a boolean</returns>
        Protected Function ShouldSerializeFixedWidth() As Boolean
            Return 0 <> Me._fixedWidth
        End Function

        ''' <summary>
        ''' Resets the FixedWidth to 0.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetFixedWidth()
            Me.FixedWidth = 0
        End Sub

#End Region 'FixedWidth

#Region "HasTabPage"

        ''' <summary>
        ''' Returns true if the <see cref="UltraTab.TabPage"/> property is set.
        ''' </summary>
        Friend ReadOnly Property HasTabPage As Boolean
            Get
                Return Me._tabPage IsNot Nothing
            End Get
        End Property

#End Region 'HasTabPage

#Region "HotTrackAppearance"

        ''' <summary>
        ''' Returns or sets the system appearance used during hot tracking. For an active tab it takes precedence over the <b>SelectedTabAppearance</b>.
        ''' </summary>
        ''' <remarks>
        ''' <seealso cref="AppearanceBase"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTab_P_HotTrackAppearance")>
        <LocalizedCategory("LC_Appearance")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Property HotTrackAppearance As AppearanceBase
            Get
                ' Lazy creation, as for the other appearances. The collection is reattached on
                ' each read.
                If Me.hotTrackAppearanceHolder Is Nothing Then
                    Me.hotTrackAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If _tabControl IsNot Nothing Then
                    Me.hotTrackAppearanceHolder.Collection = _tabControl.Appearances
                End If

                Return Me.hotTrackAppearanceHolder.Appearance
            End Get
            Set(value As AppearanceBase)
                If Me.hotTrackAppearanceHolder IsNot Nothing AndAlso Me.hotTrackAppearanceHolder.HasAppearance AndAlso
                    value Is Me.hotTrackAppearanceHolder.Appearance Then
                    Return
                End If

                If Me.hotTrackAppearanceHolder Is Nothing Then
                    Me.hotTrackAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If _tabControl IsNot Nothing Then
                    Me.hotTrackAppearanceHolder.Collection = _tabControl.Appearances
                End If

                Me.hotTrackAppearanceHolder.Appearance = value
                Me.NotifyPropChange(UltraTabControlPropertyId.HotTrackAppearance)
            End Set
        End Property

        ''' <summary>
        ''' Check if the <see cref="HotTrackAppearance"/> property has been set
        ''' </summary>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property HasHotTrackAppearance As Boolean
            Get
                Return Me.hotTrackAppearanceHolder IsNot Nothing AndAlso Me.hotTrackAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Do not call this method directly. it is used internally for VS.NET's design capabilities.
        ''' </summary>
        ''' <returns>Returns a boolean</returns>
        Protected Function ShouldSerializeHotTrackAppearance() As Boolean
            Return Me.HasHotTrackAppearance AndAlso Me.hotTrackAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the HotTrackAppearance property to the default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetHotTrackAppearance()
            If Me.HasHotTrackAppearance Then
                Me.hotTrackAppearanceHolder.Reset()
                Me.NotifyPropChange(UltraTabControlPropertyId.HotTrackAppearance)
            End If
        End Sub

#End Region 'HotTrackAppearance

#Region "Index"

        ''' <summary>
        ''' Returns the index of <see cref="UltraTab"/> within the <b>Tabs</b> collection. This index runtime only and will depend on the index of object in the <b>Tabs</b> collection. Note that the index object in the Appearance object collection can be different.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Public ReadOnly Property Index As Integer
            Get
                If _tabControl Is Nothing Then
                    Return -1
                End If

                ' While a bound control is raising TabDataInitialized, the stored index is
                ' returned without checking it against the Tabs collection.
                If _tabControl.IsBound AndAlso _tabControl.EventManager.InProgress(UltraTabControlEventId.TabDataInitialized) Then
                    Return Me._index
                End If

                ' The cached index is trusted only if the Tabs collection still holds this tab at
                ' that position. For example, if _index is 3 and Tabs(3) is this tab, no search is
                ' made. After an insert ahead of it, IndexOf finds it at 4 and 4 is cached.
                If Me._index >= 0 AndAlso Me._index < _tabControl.Tabs.Count AndAlso Me Is _tabControl.Tabs(Me._index) Then
                    Return Me._index
                End If

                ' IndexOf returns -1 when this tab is not in its owner's Tabs collection, and that
                ' -1 is cached too.
                Me._index = _tabControl.Tabs.IndexOf(Me)

                Return Me._index
            End Get
        End Property

#End Region 'Index

#Region "IsHotTracked"

        ''' <summary>
        ''' Indicates true if the tab is being hot tracked.
        ''' </summary>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property IsHotTracked As Boolean
            Get
                If _tabControl Is Nothing Then
                    Return False
                End If

                ' Reports not hot-tracked while a bound control is raising TabDataInitialized.
                If _tabControl.IsBound AndAlso _tabControl.EventManager.InProgress(UltraTabControlEventId.TabDataInitialized) Then
                    Return False
                End If

                Return _tabControl.HotTrackedTab Is Me
            End Get
        End Property

#End Region 'IsHotTracked

#Region "IsInView"

        ''' <summary>
        ''' Indicates whether the specified tab is totally within view.
        ''' </summary>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property IsInView As Boolean
            Get
                If _tabControl Is Nothing Then
                    Return False
                End If

                ' Reports not in view while a bound control is raising TabDataInitialized.
                If _tabControl.IsBound AndAlso _tabControl.EventManager.InProgress(UltraTabControlEventId.TabDataInitialized) Then
                    Return False
                End If

                Return _tabControl.TabManager.IsTabItemInView(Me)
            End Get
        End Property

#End Region 'IsInView

#Region "Key"

        ''' <summary>
        ''' Key that uniquely identifies the object.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The <b>Key</b> property is used to uniquely identify an object.</p>
        ''' </remarks>
        <MergableProperty(False)>
        <LocalizedDescription("LD_UltraTab_P_Key")>
        <LocalizedCategory("LC_Data")>
        Public Overrides Property Key As String
            Get
                ' An explicitly set key always wins over the bound key member.
                If MyBase.Key.Length > 0 Then
                    Return MyBase.Key
                End If

                ' Pick up the key from the list object.
                '
                If Me.TabStripControl IsNot Nothing AndAlso Me.TabStripControl.TabKeyMemberDescriptor IsNot Nothing AndAlso
                    Me.TabStripControl.List IsNot Nothing AndAlso Me.ListObject IsNot Nothing Then

                    Dim val As Object = Nothing
                    Try
                        val = Me.TabStripControl.TabKeyMemberDescriptor.GetValue(Me.ListObject)
                    Catch ex As Exception
                        ' Ignore the exception thrown by the Get method. This is
                        ' the case where the member key is not set properly.
                        '
                        Return String.Empty
                    End Try

                    If TypeOf val Is String Then
                        Return DirectCast(val, String)
                    ElseIf val IsNot Nothing Then
                        Return val.ToString()
                    End If
                End If

                Return String.Empty
            End Get
            Set(value As String)
                ' Make sure that the key has actually changed
                '
                If Not MyBase.Key.Equals(value) Then
                    MyBase.Key = value

                    ' Notify the collection
                    '
                    Me.NotifyPropChange(UltraTabControlPropertyId.Key)
                End If
            End Set
        End Property

#End Region 'Key

#Region "RowNumber"

        ''' <summary>
        ''' Gets the row number for the <see cref="UltraTab"/>. The first row is number 1. The row number also depends on the orienation style. If multiple rows are supported via the <see cref="UltraTabControlBase.Appearance"/> <b>TabRowSpacing</b> property then the <b>RowNumber</b> vlue will depend on the Orientation style.
        ''' </summary>
        ''' <seealso cref="UltraTabControlBase"/>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property RowNumber As Integer
            Get
                ' An unowned tab is treated as sitting on the first row.
                If _tabControl Is Nothing Then
                    Return 1
                End If

                Return _tabControl.TabManager.GetTabItemRowNumber(Me)
            End Get
        End Property

#End Region 'RowNumber

#Region "Selected"

        ''' <summary>
        ''' Gets or sets a value indicating whether the Tab is selected
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Public Property Selected As Boolean
            Get
                If _tabControl Is Nothing Then
                    ' With no owner yet, the flag given to New(Boolean) is reported. InitControl
                    ' applies that flag once the tab is attached.
                    Return Me.selectedWhenSerialized
                End If

                Return _tabControl.SelectedTab Is Me
            End Get
            Set(value As Boolean)
                ' Selection can only be set, not cleared, from the tab. Assigning False throws.
                ' Select another tab to deselect this one.
                If Not value Then
                    Throw New ArgumentException(SR.GetString("LE_V2_Exception_0"))
                End If

                If _tabControl IsNot Nothing Then
                    _tabControl.SelectedTab = Me
                End If
            End Set
        End Property

#End Region 'Selected

#Region "SelectedAppearance"

        ''' <summary>
        ''' Returns or sets the appearance where the properties that are not set in the <b>SelectedAppearance</b> are inherited from parent objects.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The <b>SelectedAppearance</b> provides a means for specifying a separate appearance that is used when the tab is selected. If no selected appearance is assigned, then the appearance provided by the <b>Appearance</b> object is used instead.</p>
        ''' <seealso cref="AppearanceBase"/>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_UltraTab_P_SelectedAppearance")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Property SelectedAppearance As AppearanceBase
            Get
                ' Lazy creation, as for the other appearances. The collection is reattached on
                ' each read.
                If Me.selectedAppearanceHolder Is Nothing Then
                    Me.selectedAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.selectedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If _tabControl IsNot Nothing Then
                    Me.selectedAppearanceHolder.Collection = _tabControl.Appearances
                End If

                Return Me.selectedAppearanceHolder.Appearance
            End Get
            Set(value As AppearanceBase)
                If Me.selectedAppearanceHolder IsNot Nothing AndAlso Me.selectedAppearanceHolder.HasAppearance AndAlso
                    value Is Me.selectedAppearanceHolder.Appearance Then
                    Return
                End If

                If Me.selectedAppearanceHolder Is Nothing Then
                    Me.selectedAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.selectedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If _tabControl IsNot Nothing Then
                    Me.selectedAppearanceHolder.Collection = _tabControl.Appearances
                End If

                Me.selectedAppearanceHolder.Appearance = value
                Me.NotifyPropChange(UltraTabControlPropertyId.SelectedAppearance)
            End Set
        End Property

        ''' <summary>
        ''' Check if the <see cref="SelectedAppearance"/> property has been set
        ''' </summary>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property HasSelectedAppearance As Boolean
            Get
                Return Me.selectedAppearanceHolder IsNot Nothing AndAlso Me.selectedAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Do not call this method directly. it is used internally for VS.NET's design capabilities.
        ''' </summary>
        ''' <returns>Returns a boolean</returns>
        Protected Function ShouldSerializeSelectedAppearance() As Boolean
            Return Me.HasSelectedAppearance AndAlso Me.selectedAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the SelectedAppearance property to the default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetSelectedAppearance()
            If Me.HasSelectedAppearance Then
                Me.selectedAppearanceHolder.Reset()
                Me.NotifyPropChange(UltraTabControlPropertyId.SelectedAppearance)
            End If
        End Sub

#End Region ' SelectedAppearance

#Region "TabControl"

        ''' <summary>
        ''' Returns a reference to the <see cref="UltraTabControlBase"/> control.
        ''' </summary>
        ''' <seealso cref="UltraTabControlBase"/>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property TabControl As UltraTabControlBase
            Get
                Return Me._tabControl
            End Get
        End Property

#End Region 'TabControl

#Region "TabPage"

        ''' <summary>
        ''' Returns or sets a reference to the <b>UltraTabPageControl</b> that shares tab item position and state. This technique does guarantee that a tabbing sequence within a tab is maintained.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">One purpose of defining a tab item is to display or activatesome additional elements, but these data elements come in addition to the tab item UI. In other words they share the same client area, until the tab is selected.</p>
        ''' <seealso cref="UltraTabPageControl"/>
        ''' </remarks>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        <Browsable(False)>
        Public Property TabPage As UltraTabPageControl
            Get
                If _tabControl IsNot Nothing Then
                    ' If the tab control is a tab strip, then fetch back the
                    ' SharedControlsPage.
                    '
                    If TypeOf _tabControl Is UltraTabStripControl Then
                        Return _tabControl.SharedControlsPage
                    End If

                    If Me._tabPage Is Nothing Then
                        ' The page is created lazily on first read and added to the owner's
                        ' Controls. Reading TabPage therefore has the side effect of creating a
                        ' child control.
                        Me._tabPage = _tabControl.CreateTabPage(Me)

                        If Me._tabPage IsNot Nothing Then
                            Try
                                ' If the add throws InvalidOperationException, the page stays
                                ' assigned to this tab even though it may not be parented.
                                _tabControl.Controls.Add(Me._tabPage)
                            Catch ex As InvalidOperationException
                                ' we don't want to throw an exception if this occurs,
                                ' instead let the owning tabControl handle the exception
                                ' by looking to see if a parent chain is creating an
                                ' infinite loop
                            End Try
                        End If
                    End If
                End If

                Return Me._tabPage
            End Get
            Set(value As UltraTabPageControl)
                If Me._tabPage IsNot value Then
                    ' if one is set and we try to set
                    ' a different one throw an exception
                    '
                    If Me._tabPage IsNot Nothing Then
                        Throw New ArgumentException(SR.GetString("LE_V2_Exception_1"))
                    End If

                    ' set the tab page
                    '
                    Me._tabPage = value

                    If Me._tabPage IsNot Nothing Then
                        ' The page is given this tab before any Enabled sync, so the page knows
                        ' its tab by the time its properties are pushed.
                        Me._tabPage.InitializeTab(Me)

                        ' At design time the Enabled property is pushed to the tab
                        ' page instead of being serialized by the page.
                        '
                        If _tabControl IsNot Nothing AndAlso _tabControl.Initialized AndAlso _tabControl.IsDesignMode Then
                            ' Runs the Enabled setter, which in design mode writes through the
                            ' page's property descriptor.
                            Me.Enabled = Me._enabled
                        End If
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Do not call this method directly. it is used internally for VS.NET's design capabilities.
        ''' </summary>
        ''' <returns>Returns a boolean</returns>
        Protected Function ShouldSerializeTabPage() As Boolean
            ' Tab strips never serialize a page because their TabPage always reports the shared
            ' page.
            If _tabControl Is Nothing OrElse TypeOf _tabControl Is UltraTabStripControl Then
                Return False
            End If

            Return Me._tabPage IsNot Nothing
        End Function

#End Region ' TabPage

#Region "Text"

        ''' <summary>
        ''' Gets or sets the text displayed by the tab
        ''' </summary>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_UltraTab_P_Text")>
        <Localizable(True)>
        Public Property Text As String
            Get
                Dim tabStrip As UltraTabStripControl = Me.TabStripControl

                ' In design mode, when bound, the Text property returns the name of the
                ' text field.
                '
                If tabStrip IsNot Nothing AndAlso tabStrip.IsDesignMode AndAlso
                    tabStrip.TabTextMemberDescriptor IsNot Nothing Then
                    Return tabStrip.TabTextMemberDescriptor.Name
                End If

                ' An explicitly assigned string wins, even an empty one. Text set to "" therefore
                ' hides a bound text value, unlike ToolTipText, where "" falls through to the
                ' bound value.
                If Me._text IsNot Nothing Then
                    Return Me._text
                End If

                ' Pick up the text from the list object.
                '
                If tabStrip IsNot Nothing AndAlso tabStrip.TabTextMemberDescriptor IsNot Nothing AndAlso
                    tabStrip.List IsNot Nothing AndAlso Me.ListObject IsNot Nothing Then

                    Dim val As Object = Nothing
                    Try
                        val = Me.TabStripControl.TabTextMemberDescriptor.GetValue(Me.ListObject)
                    Catch ex As Exception
                        ' Ignore the exception thrown by the Get method. This is
                        ' the case where the member key is not set properly.
                        '
                        Return String.Empty
                    End Try

                    If TypeOf val Is String Then
                        Return DirectCast(val, String)
                    ElseIf val IsNot Nothing Then
                        Return val.ToString()
                    End If
                End If

                Return String.Empty
            End Get
            Set(value As String)
                Me._text = value

                Me.NotifyPropChange(UltraTabControlPropertyId.Text)
            End Set
        End Property

        ''' <summary>
        ''' Method for VS.NET's designer support
        ''' </summary>
        ''' <returns>Returns a boolean</returns>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Protected Function ShouldSerializeText() As Boolean
            ' An empty string is not serialized. An explicit "" is therefore lost on reload, and
            ' the tab reverts to bound text.
            Return Me._text IsNot Nothing AndAlso Me._text.Length > 0
        End Function

        ''' <summary>
        ''' Resets the text to the default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetText()
            ' Only a non-empty text is reset. An explicit "" stays as it is, and keeps hiding any
            ' bound text.
            If Me.ShouldSerializeText() Then
                Me.Text = Nothing
            End If
        End Sub

#End Region 'Text

#Region "ToolTipText"

        ''' <summary>
        ''' Returns or sets the text that will be displayed as a tooltip for the tab.
        ''' </summary>
        <Localizable(True)>
        <LocalizedCategory("LC_Misc")>
        <LocalizedDescription("LD_UltraTab_P_ToolTipText")>
        Public Property ToolTipText As String
            Get
                ' Null and empty both fall through to the bound value. Only a non-empty string
                ' overrides the binding.
                If Me._toolTipText IsNot Nothing AndAlso Me._toolTipText.Length > 0 Then
                    Return Me._toolTipText
                End If

                ' Support for tooltip text binding. Get the value from the property set via
                ' the ToolTipTextMember property.
                '
                If Me.TabStripControl IsNot Nothing AndAlso Me.TabStripControl.ToolTipTextMemberDescriptor IsNot Nothing AndAlso
                    Me.TabStripControl.List IsNot Nothing AndAlso Not Me.TabStripControl.IsDesignMode AndAlso
                    Me.ListObject IsNot Nothing Then

                    Dim val As Object = Nothing
                    Try
                        val = Me.TabStripControl.ToolTipTextMemberDescriptor.GetValue(Me.ListObject)
                    Catch ex As Exception
                        ' Ignore the exception thrown by the Get method. This is
                        ' the case where the member key is not set properly.
                        '
                        Return String.Empty
                    End Try

                    If TypeOf val Is String Then
                        Return DirectCast(val, String)
                    ElseIf val IsNot Nothing Then
                        Return val.ToString()
                    End If
                End If

                Return String.Empty
            End Get
            Set(value As String)
                Me._toolTipText = value

                Me.NotifyPropChange(UltraTabControlPropertyId.ToolTipText)
            End Set
        End Property

        ''' <summary>
        ''' Do not call this method directly. it is used internally for VS.NET's design capabilities.
        ''' </summary>
        ''' <returns>Returns a boolean</returns>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Protected Function ShouldSerializeToolTipText() As Boolean
            Return Me._toolTipText IsNot Nothing AndAlso Me._toolTipText.Length > 0
        End Function

        ''' <summary>
        ''' Resets ToolTipText to the default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetToolTipText()
            If Me.ShouldSerializeToolTipText() Then
                Me.ToolTipText = Nothing
            End If
        End Sub

#End Region 'ToolTipText

#Region "Visible"

        ''' <summary>
        ''' Gets or sets a value indicating whether the tab is visible
        ''' </summary>
        <LocalizedDescription("LD_UltraTab_P_Visible")>
        <LocalizedCategory("LC_Appearance")>
        Public Property Visible As Boolean
            Get
                Return Me._visible
            End Get
            Set(value As Boolean)
                If value <> Me._visible Then
                    ' Hiding the selected tab at run time first moves the selection away. The
                    ' search order is next selectable, previous selectable, next visible, then
                    ' previous visible. If all four fail, SelectedTab becomes Nothing.
                    If Not value AndAlso Me.Selected AndAlso _tabControl IsNot Nothing AndAlso Not _tabControl.IsDesignMode Then
                        ' Look for the next selectable tab, then for the next visible tab.
                        '
                        Dim newTab As UltraTab = TryCast(_tabControl.TabManager.GetNextSelectableTabItem(Me, False), UltraTab)
                        If newTab Is Nothing Then
                            newTab = TryCast(_tabControl.TabManager.GetPreviousSelectableTabItem(Me, False), UltraTab)
                        End If
                        If newTab Is Nothing Then
                            newTab = TryCast(_tabControl.TabManager.GetNextVisibleTabItem(Me, False), UltraTab)
                        End If
                        If newTab Is Nothing Then
                            newTab = TryCast(_tabControl.TabManager.GetPreviousVisibleTabItem(Me, False), UltraTab)
                        End If
                        _tabControl.SelectedTab = newTab
                    End If

                    ' The flag flips only after the selection has moved, so the tab was still
                    ' visible when the neighbour search ran.
                    Me._visible = value

                    ' Make sure we have a selected tab
                    '
                    If value AndAlso _tabControl IsNot Nothing AndAlso Not _tabControl.IsDesignMode AndAlso
                        _tabControl.SelectedTab Is Nothing Then
                        _tabControl.SelectedTab = Me
                    End If

                    Me.NotifyPropChange(UltraTabControlPropertyId.Visible)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Do not call this method directly. it is used internally for VS.NET's design capabilities.
        ''' </summary>
        ''' <returns>Returns a boolean</returns>
        Protected Function ShouldSerializeVisible() As Boolean
            ' Only the non-default False is serialized.
            Return Not Me._visible
        End Function

        ''' <summary>
        ''' Resets the Visible property
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetVisible()
            Me.Visible = True
        End Sub

#End Region 'Visible

#Region "VisibleIndex"

        ''' <summary>
        ''' Returns or sets the index of the tab within the visible tabs. This index is runtime only and depends on the index of the object in the <see cref="UltraTabControlBase.VisibleTabs"/> collection.
        ''' </summary>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property VisibleIndex As Integer
            Get
                If _tabControl Is Nothing Then
                    Return Me._visibleIndex
                End If

                ' During TabDataInitialized on a bound control, the stored visible index is
                ' returned unchecked, like Index.
                If _tabControl.IsBound AndAlso _tabControl.EventManager.InProgress(UltraTabControlEventId.TabDataInitialized) Then
                    Return Me._visibleIndex
                End If

                Dim visibleTabsColl As VisibleTabsCollection = _tabControl.VisibleTabs

                ' Same cache check as Index, but against VisibleTabs. A hidden tab is not in that
                ' collection and resolves to -1.
                If Me._visibleIndex >= 0 AndAlso Me._visibleIndex < visibleTabsColl.Count AndAlso
                    Me Is visibleTabsColl(Me._visibleIndex) Then
                    Return Me._visibleIndex
                End If

                Me._visibleIndex = visibleTabsColl.IndexOf(Me)

                Return Me._visibleIndex
            End Get
            Set(value As Integer)
                If value = Me.VisibleIndex Then
                    Return
                End If

                ' Reordering needs an initialized owner that is neither disposing nor disposed. An
                ' unowned tab cannot be moved.
                If _tabControl Is Nothing OrElse Not _tabControl.Initialized OrElse _tabControl.Disposing OrElse _tabControl.IsDisposed Then
                    Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_2"))
                End If

                Dim tabCount As Integer = _tabControl.VisibleTabs.Count
                If value < 0 OrElse value >= tabCount Then
                    Throw New ArgumentOutOfRangeException()
                End If

                Dim tab As UltraTab = _tabControl.VisibleTabs(value)

                Dim position As RelativePosition

                ' Moving right places the tab after the tab now at the target slot, and moving
                ' left places it before that tab. Either way it lands at the target. For example,
                ' going from 1 to 3 puts it after the old tab 3, and going from 3 to 1 puts it
                ' before the old tab 1.
                If value > Me.VisibleIndex Then
                    position = RelativePosition.After
                Else
                    position = RelativePosition.Before
                End If

                Me.Reposition(tab, position)

                ' The cache is set directly so the next read returns the target position without a
                ' search, provided the collection agrees.
                Me._visibleIndex = value
            End Set
        End Property

#End Region 'VisibleIndex

#Region "CachedVisibleIndex"

        ''' <summary>
        ''' Allows access to the cached Visible index of the ITab object
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">This index was saved before the object was moved from its original position and as such it can be accessed by the control developer using this function to determine the original index for the object. (Not applicable to programmatically added tabs.)</p>
        ''' </remarks>
        Friend ReadOnly Property CachedVisibleIndex As Integer
            Get
                Return Me._cachedVisibleIndex
            End Get
        End Property

#End Region 'CachedVisibleIndex

#Region "EnabledResolved"

        Friend ReadOnly Property EnabledResolved As Boolean
            Get
                ' In design mode a disabled tab still acts enabled, so it can be selected and
                ' edited.
                If _tabControl IsNot Nothing AndAlso _tabControl.IsDesignMode Then
                    Return True
                End If

                Return Me.Enabled
            End Get
        End Property

#End Region 'EnabledResolved

#Region "IsAddRow"

        ''' <summary>
        ''' Indicates whether this tab defines a new item row
        ''' </summary>
        Friend ReadOnly Property IsAddRow As Boolean
            Get
                Return Me._isAddRow
            End Get
        End Property

#End Region 'IsAddRow

#Region "ListIndex"

        ''' <summary>
        ''' Constant index in the list. Returns -1 if it isn't bound.
        ''' Note that this isn't the visible index nor is it the Index.
        ''' </summary>
        Friend ReadOnly Property ListIndex As Integer
            Get
                Return Me._listIndex
            End Get
        End Property

#End Region 'ListIndex

#Region "ListObject"

        Friend ReadOnly Property ListObject As Object
            Get
                Dim ts As UltraTabStripControl = Me.TabStripControl
                ' List objects are synchronized lazily. If the strip's list version has moved past
                ' the last synced version, every tab's list object is refreshed before this one is
                ' returned.
                If ts IsNot Nothing AndAlso ts.ListObjectVersion <> ts.ListObjectVersionSynched Then
                    ts.SyncListObjects()
                End If

                Return Me._listObject
            End Get
        End Property

#End Region 'ListObject

#Region "SortValue"

        ''' <summary>
        ''' Gets the value that this <b>UltraTab</b> will be sorted by
        ''' </summary>
        Friend ReadOnly Property SortValue As Object
            Get
                ' Get the member descriptor off the ultratabstripcontrol
                '
                Dim val As Object
                ' Reads through ListObject, so a pending list resync happens first. A throwing
                ' getter gives Nothing, the same as having no sort member.
                If Me.TabStripControl IsNot Nothing AndAlso Me.TabStripControl.SortMemberDescriptor IsNot Nothing AndAlso
                    Me.TabStripControl.List IsNot Nothing Then
                    Try
                        val = Me.TabStripControl.SortMemberDescriptor.GetValue(Me.ListObject)
                    Catch ex As Exception
                        val = Nothing
                    End Try
                Else
                    Return Nothing
                End If

                Return val
            End Get
        End Property

#End Region 'SortValue

#Region "TabStripControl"

        ''' <summary>
        ''' Returns a reference to the <see cref="UltraTabStripControl"/> control.
        ''' </summary>
        ''' <seealso cref="UltraTabStripControl"/>
        Friend ReadOnly Property TabStripControl As UltraTabStripControl
            Get
                Return TryCast(Me._tabControl, UltraTabStripControl)
            End Get
        End Property

#End Region 'TabStripControl

#Region "VisibleOrderSerializer"

        Friend Property VisibleOrderSerializer As UltraTabVisibleOrderSerializer
            Get
                Return Me._visibleOrderSerializer
            End Get
            Set(value As UltraTabVisibleOrderSerializer)
                Me._visibleOrderSerializer = value
            End Set
        End Property

#End Region 'VisibleOrderSerializer

#Region "VisibleResolved"

        Friend ReadOnly Property VisibleResolved As Boolean
            Get
                ' In design mode a hidden tab is still laid out, so it stays reachable in the
                ' designer.
                If _tabControl IsNot Nothing AndAlso _tabControl.IsDesignMode Then
                    Return True
                End If

                Return Me._visible
            End Get
        End Property

#End Region 'VisibleResolved

#Region "Methods"

#Region "EnsureTabInView"

        ''' <summary>
        ''' Ensures that the tab is within view
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The EnsureTabInView method is a scrolling method that will bring the specified UltraTab within view of the client area of the UltraTabControlBase.</p>
        ''' </remarks>
        Public Sub EnsureTabInView()
            If _tabControl Is Nothing Then
                Return
            End If

            ' Scrolling is skipped while a bound control is raising TabDataInitialized.
            If _tabControl.IsBound AndAlso _tabControl.EventManager.InProgress(UltraTabControlEventId.TabDataInitialized) Then
                Return
            End If

            _tabControl.TabManager.EnsureTabItemInView(Me)
        End Sub

#End Region ' EnsureTabInView

#Region "Reposition"

        ''' <summary>
        ''' Reposition the tab relative to another tab specified by the <b>relativeTab</b> parameter and the position specified by the <b>relativePosition</b> parameter.
        ''' </summary>
        ''' <param name="relativeTab">The <see cref="UltraTab"/> used to reference the movement.</param>
        ''' <param name="relativePosition">Position value (<b>Before</b> or <b>After</b>) relative to the specified <b>relativeTab</b>.</param>
        Public Sub Reposition(relativeTab As UltraTab, relativePosition As RelativePosition)
            ' Moving requires a live owner that is not initializing.
            If _tabControl Is Nothing OrElse _tabControl.Disposing OrElse _tabControl.IsDisposed OrElse _tabControl.Initializing Then
                Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_2"))
            End If

            ' In design mode the Tabs collection itself is reordered. At run time the tab manager
            ' moves the item.
            If _tabControl.IsDesignMode Then
                _tabControl.Tabs.RepositionTab(Me, relativeTab, relativePosition)
            Else
                Me.TabControl.TabManager.MoveTabItem(Me, relativeTab, relativePosition)
            End If
        End Sub

#End Region ' Reposition

#Region "ResolveAppearance"

        ''' <summary>
        ''' Resolves the appearance.
        ''' </summary>
        ''' <param name="appearance">The appearance to resolve</param>
        ''' <param name="requestedProps">Properties to resolve</param>
        Public Sub ResolveAppearance(ByRef appearance As AppearanceData, requestedProps As AppearancePropFlags)
            Me.ResolveAppearance(appearance, requestedProps, False)
        End Sub

        ''' <summary>
        ''' Resolves the appearance.
        ''' </summary>
        ''' <param name="appearance">The appearance to resolve</param>
        ''' <param name="requestedProps">Properties to resolve</param>
        ''' <param name="excludeHotTrackSettings">Exclude the hot tracking settings from the resolution</param>
        Public Sub ResolveAppearance(ByRef appearance As AppearanceData, requestedProps As AppearancePropFlags, excludeHotTrackSettings As Boolean)
            ' Builds the state flags from live values. Selected, Active and hot tracking can
            ' combine, for example Selected Or Active Or Hot while the pointer is over the current
            ' tab.
            Dim state1 As UltraWinTabs.TabState = UltraWinTabs.TabState.Normal

            If Me.Selected Then
                state1 = state1 Or UltraWinTabs.TabState.Selected
            End If

            ' Hot is added only when the tab is under the pointer and the owner's HotTrackResolved
            ' is on. Callers can pass excludeHotTrackSettings to suppress it even then.
            If Not excludeHotTrackSettings AndAlso Me.IsHotTracked AndAlso DirectCast(Me, UltraWinTabs.ITabItem).HotTrack Then
                state1 = state1 Or UltraWinTabs.TabState.Hot
            End If

            If Me.Active Then
                state1 = state1 Or UltraWinTabs.TabState.Active
            End If

            Me.ResolveAppearance(appearance, requestedProps, state1)
        End Sub

        ''' <summary>
        ''' Resolves the appearances based on the state of the object.
        ''' </summary>
        ''' <param name="appearance">The resolved appearance properties (to be updated with this object's property values)</param>
        ''' <param name="requestedProps">The requested properties (to be updated with those properties that have been resolved).</param>
        ''' <param name="state">The state for which to resolve.</param>
        Public Sub ResolveAppearance(ByRef appearance As AppearanceData, requestedProps As AppearancePropFlags, state As UltraWinTabs.TabState)
            Me.ResolveAppearanceCore(appearance, requestedProps, state)
        End Sub

        Private Sub ResolveAppearanceCore(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, state As UltraWinTabs.TabState)
            ' Hot tracking settings are resolved first, except for the wizard and note page styles.
            '
            If (state And UltraWinTabs.TabState.Hot) = UltraWinTabs.TabState.Hot Then
                Select Case _tabControl.StyleResolved
                    Case UltraTabControlStyle.Wizard, UltraTabControlStyle.NotePage, UltraTabControlStyle.NotePageFlat
                    Case Else
                        ResolveAppearancePhase(UltraTab.AppearanceResolutionPhase.HotTrack, appearance, requestedProps)
                End Select
            End If

            If requestedProps <> 0 AndAlso UltraWinTabs.TabState.Active = (state And UltraWinTabs.TabState.Active) Then
                ResolveAppearancePhase(UltraTab.AppearanceResolutionPhase.Active, appearance, requestedProps)
            End If

            If requestedProps <> 0 AndAlso UltraWinTabs.TabState.Selected = (state And UltraWinTabs.TabState.Selected) Then
                ResolveAppearancePhase(UltraTab.AppearanceResolutionPhase.Selected, appearance, requestedProps)
            End If

            ' The tab's own Appearance is merged only after the active and selected phases. A
            ' property set both here and in SelectedAppearance therefore shows the selected value
            ' while the tab is selected.
            If requestedProps <> 0 Then
                ResolveAppearancePhase(UltraTab.AppearanceResolutionPhase.Tab, appearance, requestedProps)
            End If

            ' The control's default resolution comes last and only receives whatever the earlier
            ' phases left in requestedProps.
            If requestedProps <> 0 Then
                ResolveAppearancePhase(UltraTab.AppearanceResolutionPhase.Final, appearance, requestedProps)
            End If
        End Sub

#End Region ' ResolveAppearance

#Region "CacheVisibleIndex"

        ' Saves the current visible Index so callers have
        ' access to the original index after the object has been moved
        Friend Sub CacheVisibleIndex()
            ' Kept so that after a move the position before the move is still known.
            Me._cachedVisibleIndex = Me.VisibleIndex
        End Sub

#End Region 'CacheVisibleIndex

#Region "CreateVisibleOrderSerializer"

        Friend Function CreateVisibleOrderSerializer() As UltraTabVisibleOrderSerializer
            ' Captures both positions at this moment, so the serializer keeps the order even if
            ' the tab moves later.
            Return New UltraTabVisibleOrderSerializer(Me.Index, Me.VisibleIndex)
        End Function

#End Region 'CreateVisibleOrderSerializer

#Region "DestroyTabPage"

        Friend Sub DestroyTabPage()
            ' Programmatic tabs have a special UltraTabSharedControlsPage that contains
            ' the shared controls. We should not dispose that.
            '
            If Me._tabPage IsNot Nothing AndAlso _tabControl IsNot Nothing AndAlso
                Not (TypeOf Me._tabPage Is UltraTabSharedControlsPage) AndAlso
                Not DirectCast(Me._tabPage, Control).IsDisposed AndAlso
                Not DirectCast(Me._tabPage, Control).Disposing Then

                Dim site As ISite = _tabControl.Site
                Dim designerHost As IDesignerHost = Nothing
                If site IsNot Nothing Then
                    designerHost = TryCast(site.GetService(GetType(IDesignerHost)), IDesignerHost)
                End If

                ' if the tab is selected unselect it
                If Me.Selected Then
                    _tabControl.SelectedTab = Nothing
                End If

                ' Shared controls still need to be parented back.
                '
                If Me._tabPage.HasReparentedSharedControls Then
                    Me._tabPage.HasReparentedSharedControls = False
                    _tabControl.ReparentSharedControls()
                End If

                ' If there is a designer host, then destroy the component through there.
                '
                If designerHost IsNot Nothing Then
                    designerHost.DestroyComponent(Me._tabPage)
                Else
                    Me._tabPage.Dispose()
                End If

                ' set the tab page to null
                Me._tabPage = Nothing
            End If
        End Sub

#End Region ' DestroyTabPage

#Region "InitControl"

        Friend Sub InitControl(tabControl As UltraTabControlBase)
            ' Set the control if we don't have one already.
            '
            If Me._tabControl Is Nothing Then
                ' Set the owner
                '
                Me.InternalSetOwningControl(tabControl)

                ' Init excludedSharedControls collection as well.
                '
                If Me._tabControl IsNot Nothing Then
                    If Me._excludedSharedControls IsNot Nothing Then
                        ' Objects created before the owner existed are now pointed at the owner.
                        ' Holders made earlier would otherwise have no Appearances collection.
                        Me._excludedSharedControls.InitTabControl(Me._tabControl)
                    End If

                    ' set the appearance holder collection reference

                    If Me.appearanceHolder IsNot Nothing Then
                        Me.appearanceHolder.Collection = Me._tabControl.Appearances
                    End If

                    ' set the appearance holder collection reference
                    If Me.hotTrackAppearanceHolder IsNot Nothing Then
                        Me.hotTrackAppearanceHolder.Collection = Me._tabControl.Appearances
                    End If

                    ' set the appearance holder collection reference
                    If Me.selectedAppearanceHolder IsNot Nothing Then
                        Me.selectedAppearanceHolder.Collection = Me._tabControl.Appearances
                    End If

                    ' set the appearance holder collection reference
                    If Me.activeAppearanceHolder IsNot Nothing Then
                        Me.activeAppearanceHolder.Collection = Me._tabControl.Appearances
                    End If

                    ' set the appearance holder collection reference
                    If Me.clientAreaAppearanceHolder IsNot Nothing Then
                        Me.clientAreaAppearanceHolder.Collection = Me._tabControl.Appearances
                    End If
                End If
            End If

            If Me._tabPage IsNot Nothing Then
                ' Runs on every call, so the page is told about its tab again even if the owner
                ' was already set.
                Me._tabPage.InitializeTab(Me)
            End If

            ' Applies the selection recorded at construction, then clears the flag so a later
            ' InitControl does not reselect.
            If Me.selectedWhenSerialized AndAlso Me._tabControl IsNot Nothing Then
                Me.TabControl.SelectedTab = Me
                Me.selectedWhenSerialized = False

                ' In design mode the tab is also recorded as InitialSelectedTab. The type
                ' converter then emits the Boolean constructor again on the next save.
                If Me.TabControl.IsDesignMode Then
                    Me.TabControl.InitialSelectedTab = Me
                End If
            End If
        End Sub

#End Region 'InitControl

#Region "InternalOnRemovedFromCollection"

        Friend Sub InternalOnRemovedFromCollection(collection As KeyedSubObjectsCollectionBase)
            Me.OnRemovedFromCollection(collection)
        End Sub

#End Region 'InternalOnRemovedFromCollection

#Region "InternalSetIsAddRow"

        Friend Sub InternalSetIsAddRow(val As Boolean)
            Me._isAddRow = val

            ' A tab marked as the add row is registered with the strip as its last added tab.
            ' Clearing the flag does not unregister it.
            If Me._isAddRow AndAlso Me.TabStripControl IsNot Nothing Then
                Me.TabStripControl.InternalSetLastAddedTab(Me)
            End If
        End Sub

#End Region 'InternalSetIsAddRow

#Region "InternalSetListIndex"

        Friend Sub InternalSetListIndex(listIndex As Integer)
            Me._listIndex = listIndex
        End Sub

#End Region 'InternalSetListIndex

#Region "SetListObject"

        Friend Sub InternalSetListObject(listObject As Object)
            Me._listObject = listObject
        End Sub

#End Region 'SetListObject

#Region "IsMnemonic"

        Friend Function IsMnemonic(charCode As Char) As Boolean
            Dim tabText As String = Me.Text

            ' A mnemonic needs at least an ampersand and one character, so text shorter than two
            ' characters cannot match.
            If tabText Is Nothing OrElse tabText.Length < 2 Then
                Return False
            End If

            Return Control.IsMnemonic(charCode, tabText)
        End Function

#End Region 'IsMnemonic

#Region "ResetListIndex"

        Friend Sub ResetListIndex(listIndex As Integer, listObject As Object)
            Me._listIndex = listIndex
            Me._listObject = listObject
        End Sub

#End Region 'ResetListIndex

#End Region 'Methods

#Region "Private Methods"

#Region "InternalSetOwningControl"

        ''' <summary>
        ''' Setting the owner also makes its Tabs collection this tab's primary collection. A null
        ''' owner leaves the primary collection unchanged.
        ''' </summary>
        Private Sub InternalSetOwningControl(tabControl As UltraTabControlBase)
            Me._tabControl = tabControl
            If Me._tabControl IsNot Nothing Then
                Me.PrimaryCollection = Me._tabControl.Tabs
            End If
        End Sub

#End Region 'InternalSetOwningControl

#Region "ResolveAppearancePhase"

        ' used to ennumerate the different phases of appearance resolution
        '
        Private Enum AppearanceResolutionPhase
            HotTrack
            Active
            Selected
            Tab
            Final
        End Enum

        ' used to resolve the appearances for the specified phase of appearance resolution

        Private Sub ResolveAppearancePhase(phase As UltraTab.AppearanceResolutionPhase, ByRef resolvedAppearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Select Case phase
                Case UltraTab.AppearanceResolutionPhase.HotTrack
                    If Me.HasHotTrackAppearance Then
                        Me.HotTrackAppearance.MergeData(resolvedAppearance, requestedProps)
                    End If

                    ' give the tab control a chance to merge in its settings
                    If _tabControl.HasHotTrackAppearance Then
                        _tabControl.HotTrackAppearance.MergeData(resolvedAppearance, requestedProps)
                    End If

                    ' In the Default view style without themed drawing, a hot tab with no resolved
                    ' ForeColor falls back to the system hot-track colour. The flag is cleared so
                    ' that later phases do not replace it.
                    If _tabControl.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.Default AndAlso
                        Not Me.TabControl.DrawTabThemed AndAlso
                        (requestedProps And AppearancePropFlags.ForeColor) = AppearancePropFlags.ForeColor AndAlso
                        Not resolvedAppearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                        resolvedAppearance.ForeColor = SystemColors.HotTrack
                        requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
                    End If

                    ' Office2003 and VisualStudio2005 view styles use the control's colour table
                    ' for the hot-track gradient instead of the merged appearance.
                    If Infragistics.Win.UltraWinTabControl.ViewStyle.Office2003 = _tabControl.ViewStyle OrElse
                        Infragistics.Win.UltraWinTabControl.ViewStyle.VisualStudio2005 = _tabControl.ViewStyle Then

                        ' If the tab is selected, we want the gradients to be reversed
                        '
                        Dim isSelected As Boolean = Me.Selected

                        ' A selected tab swaps in the mouse-down gradient with light and dark
                        ' reversed. An unselected tab uses the not-pressed pair in normal order.
                        Dim gradientFillLight As Color = If(isSelected,
                            Me.TabControl.MSColors.HighlightMouseDownGradientDark,
                            Me.TabControl.MSColors.HighlightNotPressedGradientLight)

                        Dim gradientFillDark As Color = If(isSelected,
                            Me.TabControl.MSColors.HighlightMouseDownGradientLight,
                            Me.TabControl.MSColors.HighlightNotPressedGradientDark)

                        Me.TabControl.AdjustAppearancePropertiesForTabOrientation(gradientFillLight, gradientFillDark, resolvedAppearance, requestedProps)

                        ' if border color was requested by the appearance and not already resolved
                        ' then pass in our default border color just in case the AdjustAppearancePropertiesForTabOrientation
                        ' method does not set a border color
                        If (requestedProps And AppearancePropFlags.BorderColor) = AppearancePropFlags.BorderColor AndAlso
                            Not resolvedAppearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then

                            resolvedAppearance.BorderColor = _tabControl.MSColors.ToolBorder
                            requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
                        End If

                        ' if alpha was requested by the appearance and not already resolved
                        ' then pass in our default alpha just in case the AdjustAppearancePropertiesForTabOrientation
                        ' method does not set an alpha
                        If (requestedProps And AppearancePropFlags.ThemedElementAlpha) = AppearancePropFlags.ThemedElementAlpha AndAlso
                            Not resolvedAppearance.HasPropertyBeenSet(AppearancePropFlags.ThemedElementAlpha) Then
                            resolvedAppearance.ThemedElementAlpha = Alpha.Transparent
                            requestedProps = requestedProps And Not AppearancePropFlags.ThemedElementAlpha
                        End If
                    End If

                Case UltraTab.AppearanceResolutionPhase.Active
                    If Me.HasActiveAppearance Then
                        Me.ActiveAppearance.MergeData(resolvedAppearance, requestedProps)
                    End If

                    ' give the tab control a chance to merge in its settings
                    If _tabControl.HasActiveTabAppearance Then
                        _tabControl.ActiveTabAppearance.MergeData(resolvedAppearance, requestedProps)
                    End If

                Case UltraTab.AppearanceResolutionPhase.Selected
                    If Me.HasSelectedAppearance Then
                        Me.SelectedAppearance.MergeData(resolvedAppearance, requestedProps)
                    End If

                    ' give the tab control a chance to merge in its settings
                    If _tabControl.HasSelectedTabAppearance Then
                        _tabControl.SelectedTabAppearance.MergeData(resolvedAppearance, requestedProps)
                    End If

                Case UltraTab.AppearanceResolutionPhase.Tab
                    If Me.HasAppearance Then
                        Me.Appearance.MergeData(resolvedAppearance, requestedProps)
                    End If

                Case UltraTab.AppearanceResolutionPhase.Final
                    ' Hands whatever is still requested to the owning control, with this tab
                    ' passed so the control can resolve per-tab defaults.
                    _tabControl.ResolveDefaultTabAppearance(Me, resolvedAppearance, requestedProps)
            End Select
        End Sub

#End Region 'ResolveAppearancePhase

#End Region ' Private Methods

#Region "UltraTab Type Converter"

        ''' <summary>
        ''' TypeConverter for the UltraTab class.
        ''' </summary>
        Public NotInheritable Class UltraTabTypeConverter
            Inherits ExpandableObjectConverter

            ''' <summary>
            ''' Overridden. Returns a boolean flag indicating if the converter can convert to the specified type.
            ''' </summary>
            ''' <param name="context">Design-time context</param>
            ''' <param name="destinationType">Tries to determine if this converter can convert the object to the specified type</param>
            ''' <returns>
            ''' True if the converter can convert to the specified type, False if it cannot.
            ''' </returns>
            Public Overrides Function CanConvertTo(context As ITypeDescriptorContext, destinationType As Type) As Boolean
                If destinationType Is GetType(InstanceDescriptor) Then
                    Return True
                End If

                Return MyBase.CanConvertTo(context, destinationType)
            End Function

            ''' <summary>
            ''' Overridden. Converts the object to the specified type. Uses InstanceDescriptor when asked to
            ''' convert to code.
            ''' </summary>
            ''' <param name="context">Design-time context</param>
            ''' <param name="culture">Culture. Not used.</param>
            ''' <param name="value">The object to convert.</param>
            ''' <param name="destinationType">The type to convert to. Non-null.</param>
            ''' <returns>Returns an InstanceDescriptor if destinationType is InstanceDescriptor.</returns>
            ''' <exception cref="ArgumentNullException">Thrown if destinationType is null.</exception>
            Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As Type) As Object
                ' A null destination type throws before any conversion is tried.
                If destinationType Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_0"))
                End If

                ' Tabs are emitted as constructor calls. The tab that was initially selected uses
                ' New(True) so it is reselected when the form loads, and every other tab uses the
                ' default constructor. The descriptor is marked incomplete, so the remaining
                ' properties are still serialized separately.
                If destinationType Is GetType(InstanceDescriptor) AndAlso
                    TypeOf value Is UltraTab Then

                    Dim tab As UltraTab = TryCast(value, UltraTab)

                    ' If the tab is the one that should be initially selected, then
                    ' use the constructor that takes the selected flag.
                    '
                    Dim isInitiallySelected As Boolean = tab.TabControl IsNot Nothing AndAlso tab Is tab.TabControl.InitialSelectedTab

                    Dim ci As ConstructorInfo = If(isInitiallySelected,
                        GetType(UltraTab).GetConstructor(New Type() {GetType(Boolean)}),
                        GetType(UltraTab).GetConstructor(New Type() {}))

                    If ci IsNot Nothing Then
                        Return If(isInitiallySelected,
                            New InstanceDescriptor(ci, New Object() {True}, False),
                            New InstanceDescriptor(ci, New Object() {}, False))
                    End If
                End If

                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End Function
        End Class

#End Region 'UltraTab Type Converter

    End Class

#End Region 'UltraTab

End Namespace
