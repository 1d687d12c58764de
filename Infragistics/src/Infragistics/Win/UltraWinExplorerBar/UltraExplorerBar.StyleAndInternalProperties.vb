#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design

Imports Infragistics.Win.UltraWinScrollBar

#End Region ' Imports

Namespace Infragistics.Win.UltraWinExplorerBar

#Region "UltraExplorerBar Class"

    Partial Public Class UltraExplorerBar
        Inherits UltraControlBase
        Implements Infragistics.Shared.IUltraLicensedComponent, IImageListProvider, System.ComponentModel.ISupportInitialize

        Implements Infragistics.Shared.Serialization.ICodeDomSerializable, Infragistics.Shared.Serialization.ICodeDomSerializableEX, ISelectionManager

#Region "Overrides"

#Region "Base Class Overrides"

        ''' <summary>
        ''' Text is kept only so it can be hidden from the property grid, IntelliSense and designer
        ''' serialization. Reads and writes go straight to the base class.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), _
        Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get

            Set(ByVal value As String)
                MyBase.Text = value
            End Set
        End Property

#End Region ' Base Class Overrides

#End Region ' Overrides

#Region "Private/Internal Properties"

#Region "Private/Intnernal Properties related to the UltraExplorerBar"

        ''' <summary>
        ''' Returns true if an item is active and is in a collapsed group.
        ''' </summary>
        Friend ReadOnly Property IsActiveItemInCollapsedGroup() As Boolean
            Get
                ' An active item with no group counts as not collapsed.
                Return (Not Me.ActiveItem Is Nothing) AndAlso _
                    (Not Me.ActiveItem.Group Is Nothing) AndAlso _
                    (Not Me.ActiveItem.Group.ExpandedResolved)
            End Get
        End Property

#End Region ' Private/Intnernal Properties related to the UltraExplorerBar

#End Region ' Private/Internal Properties

#Region "Properties, Methods, Events"

#Region "Public Properties"

#Region "Public Properties related to the UltraExplorerBar"

#Region "Public Properties that are NOT related to UIElements (i.e. appearance related or dataBindable or utility related)"

#Region "Appearance Related Properties"

#Region "NavigationSplitterAppearance"

        ''' <summary>
        ''' Determines the appearance of the splitter bar for an outlook nav page control. Applicable when the Style property is set to OutlookNavigationPane.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Use properties of an <see cref="Infragistics.Win.AppearanceBase"/> object to define settings such as text color, background color, background image, border style, etc.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraExplorerBar_P_NavigationSplitterAppearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property NavigationSplitterAppearance() As Infragistics.Win.AppearanceBase
            Get
                ' The holder is created on first read, and its change handler is attached only at
                ' that moment. This keeps it from being subscribed twice.
                If Me.navigationSplitterAppearanceHolder Is Nothing Then

                    ' Create an appearance holder and add the PropertyChanged event.
                    Me.navigationSplitterAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.navigationSplitterAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' The collection is reassigned on every read so the holder always resolves against
                ' the control's current Appearances collection.
                Me.navigationSplitterAppearanceHolder.Collection = Me.Appearances

                Return Me.navigationSplitterAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As Infragistics.Win.AppearanceBase)

                ' If the appearance hasn't changed and the appearance holder already
                ' has an appearance, we just need to return. Otherwise we'll get
                ' frantic initialize component code with redundant set calls. 
                '
                If Me.navigationSplitterAppearanceHolder Is Nothing OrElse _
                    Not Me.navigationSplitterAppearanceHolder.HasAppearance OrElse _
                    Value IsNot Me.navigationSplitterAppearanceHolder.Appearance Then
                    If Me.navigationSplitterAppearanceHolder Is Nothing Then
                        ' Create an appearance holder and add the PropertyChanged event.
                        '
                        Me.navigationSplitterAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.navigationSplitterAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    ' We have to set the appearances collection here since the AppearanceHolder
                    ' makes sure no appearance is assigned with a null collection.
                    '
                    Me.navigationSplitterAppearanceHolder.Collection = Me.Appearances

                    ' The assignment follows the Collection assignment, because the holder refuses
                    ' an appearance while its collection is Nothing.
                    Me.navigationSplitterAppearanceHolder.Appearance = Value

                    ' A notification is raised only when the holder was missing, empty, or given a
                    ' different appearance.
                    NotifyPropChange(PropertyIds.NavigationSplitterAppearance)
                End If

            End Set
        End Property

        ''' <remarks>
        ''' <p class="note"><b>Note:</b> The HasNavigationSplitterAppearance property and NavigationSplitterAppearance property are both defined in the <see cref="UltraExplorerBar"/> class for convenience.</p>
        ''' </remarks>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasNavigationSplitterAppearance() As Boolean
            Get
                ' Checking the field directly avoids the getter, which would create a holder as a
                ' side effect.
                Return Nothing IsNot Me.navigationSplitterAppearanceHolder AndAlso Me.navigationSplitterAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <remarks>
        ''' <p class="note"><b>Note:</b> The HasNavigationSplitterAppearance property and NavigationSplitterAppearance property are both defined in the <see cref="UltraExplorerBar"/> class for convenience.</p>
        ''' </remarks>
        Protected Function ShouldSerializeNavigationSplitterAppearance() As Boolean
            ' Serialize only when an appearance exists and the holder reports non-default
            ' settings.
            Return Me.HasNavigationSplitterAppearance AndAlso Me.navigationSplitterAppearanceHolder.ShouldSerialize()
        End Function

        ''' <remarks>
        ''' <p class="note"><b>Note:</b> The ResetNavigationSplitterAppearance method and NavigationSplitterAppearance property are both defined in the <see cref="UltraExplorerBar"/> class for convenience.</p>
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetNavigationSplitterAppearance()
            ' With no appearance there is nothing to reset, and no notification is raised.
            If Me.HasNavigationSplitterAppearance Then
                Me.navigationSplitterAppearanceHolder.Reset()
                NotifyPropChange(PropertyIds.NavigationSplitterAppearance)
            End If
        End Sub

#End Region ' NavigationSplitterAppearance

#Region "Scrollbars Property"

        ''' <summary>
        ''' Specifies how the scrolling bar will appear when the contents of the ultraExplorerBarGroups exceeds the client height of the group area of the ultraExplorerBar.
        ''' </summary>
        ''' <remarks>Only applicable when the <see cref="UltraExplorerBar.Style"/> property is set to ExplorerBar, ListBar or Toolbox.</remarks>
        <LocalizedDescription("LD_UltraExplorerBar_P_Scrollbars"), _
          LocalizedCategory("LC_Appearance")> _
        Public Property Scrollbars() As Infragistics.Win.UltraWinScrollBar.ScrollbarStyle
            Get
                Return Me._scrollbars
            End Get
            Set(ByVal Value As Infragistics.Win.UltraWinScrollBar.ScrollbarStyle)

                ' The enum is validated only when the value differs, so assigning the current
                ' value never throws.
                If Value <> Me._scrollbars Then
                    ' Ensure that the value is one of the values from this enumerated
                    ' type or generate an exception
                    '
                    If [Enum].IsDefined(GetType(Infragistics.Win.UltraWinScrollBar.ScrollbarStyle), Value) = False Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_V2_Exception_34"))
                    End If

                    Me._scrollbars = Value

                    ' Group positions are recalculated in every style. The element tree is redrawn
                    ' here only in ExplorerBar style.
                    Me.VisibleGroupsManager.GroupPositionsDirty = True

                    If Me.IsExplorerBarStyle Then
                        Me.ControlUIElement.DirtyChildElements()
                    End If

                    ' Notify any listeners than the property value changed
                    NotifyPropChange(PropertyIds.Scrollbars)
                End If
            End Set
        End Property


        ''' <summary>
        ''' This member supports the Infragistics control infrastructure and 
        ''' instructs the property grid to serialize this property on the designer.
        ''' </summary>
        <EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeScrollbars() As Boolean
            ' Automatic is the default, matching ResetScrollbars.
            Return Me._scrollbars <> Infragistics.Win.UltraWinScrollBar.ScrollbarStyle.Automatic
        End Function


        ''' <summary>
        ''' Resets the Scrollbars property.
        ''' </summary>
        ''' <remarks>
        ''' Resets the scrollbars property to the default value.
        ''' </remarks>
        <EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetScrollbars()
            Me.Scrollbars = Infragistics.Win.UltraWinScrollBar.ScrollbarStyle.Automatic
        End Sub

#End Region ' Scrollbars Property

#Region "ScrollBarLook"

        ''' <summary>
        ''' Returns or sets the ScrollBarLook object. Determines the look of the scrollbar in the scrollable groups of UltraExplorerBar.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Use appearances from the collection returned by the <see cref="UltraExplorerBar.Appearances"/> property to define settings for various elements of the scrollbar such as the thumb, track, arrow buttons, etc.</p>
        ''' <seealso cref="Scrollbars"/>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraExplorerBar_P_ScrollBarLook"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ScrollBarLook() As Infragistics.Win.UltraWinScrollBar.ScrollBarLook
            Get
                ' A disposed look is treated like a missing one and rebuilt against the current
                ' Appearances collection. The new instance is pushed to the scrollbar only if the
                ' scrollbar already exists.
                If Me._scrollBarLook Is Nothing OrElse _
                    Me._scrollBarLook.Disposed Then
                    Me._scrollBarLook = New Infragistics.Win.UltraWinScrollBar.ScrollBarLook(Me.Appearances)
                    AddHandler Me._scrollBarLook.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me._scrollBarLook.InitializeAppearances(Me.Appearances)

                    If Not Me.scrollBar Is Nothing Then
                        Me.scrollBar.ScrollBarLook = Me._scrollBarLook
                    End If
                End If

                Return Me._scrollBarLook
            End Get
            Set(ByVal value As Infragistics.Win.UltraWinScrollBar.ScrollBarLook)
                ' Assigning the same instance is a no-op and raises no notification.
                If Me._scrollBarLook Is value Then
                    Return
                End If

                ' The handler must come off the old look before it is replaced. Otherwise changes
                ' to the old look would still raise property notifications on this control.
                If Not Me._scrollBarLook Is Nothing Then
                    RemoveHandler Me._scrollBarLook.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me._scrollBarLook = value

                ' The scrollbar receives the new look even when it is Nothing. After that, the
                ' next read of ScrollBarLook creates a fresh one and pushes it to the scrollbar.
                If Not Me.scrollBar Is Nothing Then
                    Me.scrollBar.ScrollBarLook = Me._scrollBarLook
                End If

                If Not Me._scrollBarLook Is Nothing Then
                    AddHandler Me._scrollBarLook.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me._scrollBarLook.InitializeAppearances(Me.Appearances)
                End If

                ' The notification is raised for any new instance, including Nothing.
                NotifyPropChange(PropertyIds.ScrollBarLook, Nothing)
            End Set
        End Property

        ''' <exclude/>
        Protected Function ShouldSerializeScrollBarLook() As Boolean
            ' A look that has never been created is not serialized, and checking this does not
            ' create one.
            Return Not Me._scrollBarLook Is Nothing AndAlso Me._scrollBarLook.ShouldSerialize()
        End Function

        ''' <exclude/>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetScrollBarLook()
            ' A look that was never created is left alone, so resetting does not allocate one.
            If Not Me._scrollBarLook Is Nothing Then
                Me._scrollBarLook.Reset()
            End If
        End Sub

#End Region 'ScrollBarLook

#End Region ' Appearance Related Properties

#Region "SelectedGroup"

        ''' <summary>
        ''' The currently displayed group in Outlook Navigation Pane Style.
        ''' </summary>
        ''' <remarks>The currently selected group, most recently clicked when <see cref="UltraExplorerBar.Style"/> is set to OutlookNavigationPane. This only applies when <see cref="UltraExplorerBar.Style"/> is OutlookNavigationPane.</remarks>
        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property SelectedGroup() As UltraExplorerBarGroup
            Get
                ' The selected group has no meaning in ExplorerBar style, so Nothing is returned
                ' there even when groups exist.
                If Me.IsExplorerBarStyle Then
                    Return Nothing
                End If

                ' The getter has a side effect. With no selection it picks and caches the first
                ' group. It returns Nothing only when Groups is empty.
                If Me._selectedGroup Is Nothing AndAlso Me.Groups.Count > 0 Then
                    Me._selectedGroup = Me.Groups(0)
                End If

                Return Me._selectedGroup
            End Get
            Set(ByVal value As UltraExplorerBarGroup)
                ' Setting a selection in ExplorerBar style is an error rather than being ignored.
                If Me.IsExplorerBarStyle Then
                    Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_35"))
                End If

                ' A selection can be changed but never cleared; Nothing throws.
                If value Is Nothing Then
                    Throw New ArgumentException(SR.GetString("LE_V2_Exception_36"))
                End If

                ' The value is validated as a group of this bar before any comparison or event.
                Dim group As UltraExplorerBarGroup = TryCast(value, UltraExplorerBarGroup)

                If group Is Nothing Then
                    Throw New ArgumentException(SR.GetString("LE_V2_Exception_37"))
                ElseIf group.ExplorerBar IsNot Me OrElse Me.Groups.IndexOf(group) < 0 Then
                    Throw New ArgumentException(SR.GetString("LE_V2_Exception_38"))
                End If

                ' Don't select the same group again.
                '
                If Me.SelectedGroup Is value Then
                    Return
                End If

                ' If we are already animating, ignore the call
                '
                If Me.IsAnimationActive OrElse Me.IsAnimationPending Then
                    Return
                End If

                ' Fire the SelectedGroupChanging event and allow user to cancel the
                ' operation.
                ' 
                Dim e As New CancelableGroupEventArgs(group, False)
                ' SelectedGroupChanging fires before any visual change. A handler that sets Cancel
                ' leaves the selection as it was. The selected-group field is never assigned in
                ' this setter; the change happens only through AnimateGroupSelection.
                Me.FireEvent(UltraExplorerBarEventIds.SelectedGroupChanging, e)
                If Not e.Cancel Then
                    ' Create an animated effect when clicking a group
                    Me.AnimateGroupSelection(group)

                    ' Specify a ChildID of -1, meaning that the notification
                    ' applies to the control.
                    Me.AccessibilityNotifyClientsInternal(System.Windows.Forms.AccessibleEvents.Reorder, -1)

                End If
            End Set
        End Property

#End Region ' SelectedGroup

#Region "Behavior Related Properties"

#Region "ShowDefaultContextMenu Property"

        ''' <summary>
        ''' When true, built-in context menus (i.e. when using UltraExplorerBarCustomizer) are directed to the default <see cref="Infragistics.Win.UltraWinToolbars.PopupMenuTool"/>.  When false, the Customizer classes
        ''' will create their own <see cref="Infragistics.Win.UltraWinToolbars.PopupMenuTool"/> to display.
        ''' </summary>
        ''' <remarks>
        '''  <p class="body">This property allows you to skip providing a ContextMenuTool for your UltraExplorerBar, letting the control generate one for you.</p>
        '''  <p class="body">This Value is set to true by default which means the control will generate a PopupMenuTool
        '''  for building the context menu.</p>
        ''' <p class="body">If you set this value to false, you will need to set a PopupMenuTool either
        '''  through toolbars UI or through code as indicated by the code below.
        '''  </p>
        '''  <p class="code">CS#:
        '''  <br>ultraExplorerBar1.<b>ContextMenuTool</b> = ultraExplorerBar1.ToolbarsManager.Tools["MyPopupMenu"] as PopupMenuTool;</p>
        '''  <p class="code">VB:
        '''  <br>ultraExplorerBar1.<b>ContextMenuTool</b> = CType(ultraExplorerBar1.ToolbarsManager.Tools("MyPopupMenu"), PopupMenuTool)</p>
        '''
        ''' <seealso cref="PopupMenuTool"/>
        ''' </remarks>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraExplorerBar_P_ShowDefaultContextMenu")> _
        Public Property ShowDefaultContextMenu() As Boolean
            Get
                Return Me._showDefaultContextMenu
            End Get
            Set(ByVal Value As Boolean)
                If Value <> Me._showDefaultContextMenu Then
                    Me._showDefaultContextMenu = Value

                    NotifyPropChange(PropertyIds.ShowDefaultContextMenu)
                End If
            End Set
        End Property

        ''' <exclude/>
        Protected Function ShouldSerializeShowDefaultContextMenu() As Boolean
            ' True is the default, matching ResetShowDefaultContextMenu.
            Const defaultValue As Boolean = True
            Return Me._showDefaultContextMenu <> defaultValue
        End Function

        ''' <exclude/>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetShowDefaultContextMenu()
            Me.ShowDefaultContextMenu = True
        End Sub

#End Region ' ShowDefaultContextMenu Property

#Region "StateButtonCheckStyle Property"

        ''' <summary>
        ''' Specifies the logic used to current check state of an <see cref="UltraExplorerBarStateButtonItem"/>.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraExplorerBar_P_StateButtonCheckStyle")> _
        Public Property StateButtonCheckStyle() As StateButtonCheckStyle
            Get
                Return Me._stateButtonCheckStyle
            End Get
            Set(ByVal Value As StateButtonCheckStyle)
                If Value <> Me._stateButtonCheckStyle Then
                    ' Undefined enum values throw before any state changes.
                    If Not [Enum].IsDefined(GetType(Infragistics.Win.UltraWinExplorerBar.StateButtonCheckStyle), Value) Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_V2_Exception_39"))
                    End If

                    Me._stateButtonCheckStyle = Value

                    NotifyPropChange(PropertyIds.StateButtonCheckStyle)

                    ' Every item is unchecked on a change of style, so check states never carry
                    ' over. Listeners are notified before the unchecking happens.
                    Me.UncheckAllItems()

                    Me.ControlUIElement.DirtyChildElements()
                End If
            End Set
        End Property

        ''' <exclude/>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeStateButtonCheckStyle() As Boolean
            ' DefaultForControlStyle is the default, matching ResetStateButtonCheckStyle.
            Return Me._stateButtonCheckStyle <> Infragistics.Win.UltraWinExplorerBar.StateButtonCheckStyle.DefaultForControlStyle
        End Function

        ''' <summary>
        ''' Resets StateButtonCheckStyle to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetStateButtonCheckStyle()
            Me.StateButtonCheckStyle = Win.UltraWinExplorerBar.StateButtonCheckStyle.DefaultForControlStyle
        End Sub

#End Region ' StateButtonCheckStyle Property

#Region "Style Property"

        ''' <summary>
        ''' Determines the style of the UltraExplorerBar control. 
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraExplorerBar_P_Style")> _
        Public Property Style() As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarStyle
            Get
                Return Me._style
            End Get
            Set(ByVal Value As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarStyle)

                If Value <> Me._style Then
                    ' Ensure that the value is one of the values from this enumerated
                    ' type or generate an exception
                    '
                    If Not [Enum].IsDefined(GetType(Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarStyle), Value) Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_V2_Exception_40"))
                    End If

                    ' Margins, header image size, visible groups, item heights and cached metrics
                    ' all depend on Style, so each is invalidated before the element tree is
                    ' dirtied.
                    Me._style = Value
                    Me.marginsResolvedDirty = True
                    Me.cachedGroupHeaderImageSizeDirty = True

                    Me.VisibleGroupsManager.VisibleGroupsDirty = True

                    Me.BumpItemHeightVersion()

                    Me.VisibleItemsVersion += 1

                    ' Adding/removing navigation overflow button changes the height of an item.
                    ' 
                    Me.Metrics.ResetCachedMetrics()

                    ' This runs after the new style is stored so the check sees the new value.
                    Me.VerifySelectableControlStyleSetting()

                    Me.ControlUIElement.DirtyChildElements()

                    ' In the VisualStudio2005 style, if we changing the Style property, we have to make sure
                    ' that everything's been initialized, so we call VerifyVisibleGroups, etc., and then
                    ' dirty the UIElements
                    '
                    If (Value = UltraExplorerBarStyle.VisualStudio2005Toolbox) Then
                        Me.VisibleGroupsManager.VisibleGroupsDirty = True
                        Me.VisibleGroupsManager.VerifyVisibleGroups()
                        Me.VisibleGroupsManager.GroupPositionsDirty = True

                        Me.VisibleItemsVersion += 1
                        Me.UIElement.DirtyChildElements()
                    End If

                    NotifyPropChange(PropertyIds.Style)

                    ' A child ID of -1 means the notification applies to the whole control.
                    AccessibilityNotifyClientsInternal(System.Windows.Forms.AccessibleEvents.Reorder, -1)

                End If
            End Set
        End Property


        ''' <exclude/>
        <EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeStyle() As Boolean
            ' ExplorerBar is the default, matching ResetStyle.
            Return Me._style <> UltraExplorerBarStyle.ExplorerBar
        End Function


        ''' <exclude/>
        <EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetStyle()
            Me.Style = UltraExplorerBarStyle.ExplorerBar
        End Sub

#End Region ' Style Property

#End Region ' Behavior Related Properties

#Region "UIElement Properties"

        ''' <summary>
        ''' Element that represents the control.
        ''' </summary>
        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property UIElement() As UltraExplorerBarUIElement
            Get
                Return Me._controlUIElement
            End Get
        End Property

        ''' <summary>
        ''' Element that represents the quick customize button of the navigation overflow button area.
        ''' </summary>
        <Browsable(False), _
         LocalizedDescription("LD_UltraExplorerBar_P_NavigationOverflowQuickCustomizeButtonUIElement"), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property NavigationOverflowQuickCustomizeButtonUIElement() As NavigationOverflowQuickCustomizeButtonUIElement
            Get
                ' Returns Nothing when the button area or its quick customize button has not been
                ' built.
                Dim buttonArea As NavigationOverflowButtonAreaUIElement = Me.NavigationOverflowButtonAreaUIElement

                If Not buttonArea Is Nothing Then
                    Return TryCast(buttonArea.GetDescendant(GetType(NavigationOverflowQuickCustomizeButtonUIElement)), NavigationOverflowQuickCustomizeButtonUIElement)
                End If

                Return Nothing
            End Get
        End Property

#End Region ' UIElement Properties

#Region "UseLargeGroupHeaderImages"

        ''' <summary>
        ''' Determines whether large images are used in the header area for groups.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">In the ExplorerBar and OutlookNavigationPane styles, the default group header images are large.  In other styles, the default group header images are small.  This property is ignored in ListBar and Toolbox styles.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraExplorerBar_P_UseLargeGroupHeaderImages")> _
        Public Property UseLargeGroupHeaderImages() As DefaultableBoolean
            Get
                Return Me._useLargeGroupHeaderImages
            End Get
            Set(ByVal Value As DefaultableBoolean)
                If Value <> Me._useLargeGroupHeaderImages Then
                    Me._useLargeGroupHeaderImages = Value
                    ' The cached header image size and the visible groups are dirtied because
                    ' header height depends on the image size.
                    Me.cachedGroupHeaderImageSizeDirty = True

                    Me.VisibleGroupsManager.VisibleGroupsDirty = True

                    Me.ControlUIElement.DirtyChildElements()

                    NotifyPropChange(PropertyIds.UseLargeGroupHeaderImages)
                End If
            End Set
        End Property

        ''' <exclude/>
        Protected Function ShouldSerializeUseLargeGroupHeaderImages() As Boolean
            Return Me._useLargeGroupHeaderImages <> DefaultableBoolean.Default
        End Function

        ''' <exclude/>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetUseLargeGroupHeaderImages()
            Me.UseLargeGroupHeaderImages = DefaultableBoolean.Default
        End Sub

        ''' <summary>
        ''' Returns a resolved value (true or false) based on the value of the UseLargeGroupHeaderImages property.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property UseLargeGroupHeaderImagesResolved() As Boolean
            Get
                ' Default resolves to large images in the ExplorerBar and OutlookNavigationPane
                ' styles and to small images elsewhere. Any value outside the three defined ones
                ' resolves to False.
                Select Case Me.UseLargeGroupHeaderImages
                    Case DefaultableBoolean.Default
                        Return Me.IsExplorerBarStyle OrElse Me.IsOutlookNavigationPaneStyle
                    Case DefaultableBoolean.True
                        Return True
                    Case DefaultableBoolean.False
                        Return False
                    Case Else
                        Return False
                End Select
            End Get
        End Property

#End Region ' UseLargeGroupHeaderImages

#Region "UseLargeNavigationOverflowButtonImages"

        ''' <summary>
        ''' Determines whether large images are used for the navigation overflow button.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraExplorerBar_P_UseLargeNavigationOverflowButtonImages")> _
        Public Property UseLargeNavigationOverflowButtonImages() As Boolean
            Get
                Return Me._useLargeNavigationOverflowButtonImages
            End Get
            Set(ByVal Value As Boolean)
                If Value <> Me._useLargeNavigationOverflowButtonImages Then
                    Me._useLargeNavigationOverflowButtonImages = Value
                    Me.cachedNavigationOverflowButtonImageSizeDirty = True

                    ' The cached image size is dirtied in every style. Layout is redone only in
                    ' navigation pane style, so switching to that style later still uses the new
                    ' size.
                    If Me.IsOutlookNavigationPaneStyle Then
                        ' This is only needed in OLNP style, since this is the only style that uses
                        ' this property.
                        Me.VisibleGroupsManager.VisibleGroupsDirty = True

                        Me.ControlUIElement.DirtyChildElements()
                    End If

                    NotifyPropChange(PropertyIds.UseLargeNavigationOverflowButtonImages)
                End If
            End Set
        End Property

        ''' <exclude/>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetUseLargeNavigationOverflowButtonImages()
            ' False is the default.
            Me.UseLargeNavigationOverflowButtonImages = False
        End Sub

#Region "ViewStyle"

        ''' <summary>
        ''' Determines the overall look of the UltraExplorerBar control regardless of the <see cref="UltraExplorerBar.Style"/> selected.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">If <b>ViewStyle</b> is set to Default, then the ViewStyle is determined by the current UltraExplorerBarStyle.</p>
        ''' </remarks>
        <LocalizedCategory("Appearance"), _
        LocalizedDescription("LD_UltraExplorerBar_P_ViewStyle")> _
        Public Property ViewStyle() As UltraExplorerBarViewStyle
            Get
                Return Me._viewStyle
            End Get
            Set(ByVal Value As UltraExplorerBarViewStyle)
                If Value <> Me._viewStyle Then
                    If Not [Enum].IsDefined(GetType(UltraExplorerBarViewStyle), Value) Then
                        ' This setter throws InvalidEnumArgumentException, unlike the
                        ' ArgumentOutOfRangeException used by the other enum setters.
                        Throw New ComponentModel.InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_41"))
                    End If

                    Me._viewStyle = Value

                    Me.VisibleGroupsManager.VisibleGroupsDirty = True

                    Me.BumpItemHeightVersion()
                    Me.Metrics.ResetCachedMetrics()

                    ' The scrollbar style is updated because it follows the resolved view style.
                    Me.SetScrollBarStyle()

                    Me.ControlUIElement.DirtyChildElements()

                    NotifyPropChange(PropertyIds.ViewStyle)
                End If
            End Set
        End Property

        ''' <exclude/>
        Protected Friend Function ShouldSerializeViewStyle() As Boolean
            ' Default is serialized as absent, so the look then follows Style.
            Return Me._viewStyle <> UltraExplorerBarViewStyle.Default
        End Function


        ''' <exclude/>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetViewStyle()
            Me.ViewStyle = UltraExplorerBarViewStyle.Default
        End Sub

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ViewStyleResolved() As UltraExplorerBarViewStyle
            Get
                ' An explicit ViewStyle always wins. Default maps from Style; for example Toolbox
                ' with Default gives XP, and OutlookNavigationPane with Default gives Office2003.
                If Me.ViewStyle <> UltraExplorerBarViewStyle.Default Then
                    Return Me.ViewStyle
                End If

                Select Case Me.Style
                    Case UltraExplorerBarStyle.ExplorerBar
                        Return UltraExplorerBarViewStyle.XPExplorerBar

                    Case UltraExplorerBarStyle.Listbar, UltraExplorerBarStyle.Toolbox

                        Return UltraExplorerBarViewStyle.XP

                    Case UltraExplorerBarStyle.OutlookNavigationPane

                        Return UltraExplorerBarViewStyle.Office2003

                    Case UltraExplorerBarStyle.VisualStudio2005Toolbox

                        Return UltraExplorerBarViewStyle.VisualStudio2005

                    ' Any unlisted style falls back to the same look as ExplorerBar.
                    Case Else

                        Return UltraExplorerBarViewStyle.XPExplorerBar
                End Select
            End Get
        End Property

#End Region ' ViewStyle

#End Region ' UseLargeNavigationOverflowButtonImages

#End Region ' Public Properties that are NOT related to UIElements (i.e. appearance related or dataBindable or utility related)

#End Region ' Public Properties related to the UltraExplorerBar

#End Region ' Public Properties

#Region "Methods (both Public and Private)"

#Region "Private/Internal Methods related to the UltraExplorerBar"

        Friend ReadOnly Property ActivateableGroups() As GroupArrayList
            Get
                Return Me.VisibleGroupsManager.ActivateableGroupsArray
            End Get
        End Property


        Friend ReadOnly Property ActivateableGroupsAndItems() As ActivateableGroupsAndItemsArrayList
            Get
                If Me._activateableGroupsAndItems Is Nothing Then
                    ' The initial capacity assumes about ten entries per group, for example 3
                    ' groups give 30 slots. This is only a sizing hint; the list still grows past
                    ' it.
                    Me._activateableGroupsAndItems = New ActivateableGroupsAndItemsArrayList(Me, Me.Groups.Count * 10)
                End If

                If Me.ActivateableGroupsAndItemsDirty Then
                    ' The flag is cleared before the rebuild. The list is rebuilt only when
                    ' something sets ActivateableGroupsAndItemsDirty, so any change to groups or
                    ' items must set it or keyboard order goes stale.
                    Me.ActivateableGroupsAndItemsDirty = False

                    Me._activateableGroupsAndItems.Clear()

                    If Me.IsOutlookNavigationPaneStyle Then
                        If Not Me.SelectedGroup Is Nothing Then
                            For i As Integer = 0 To Me.SelectedGroup.ActivateableItems.Count - 1
                                Me._activateableGroupsAndItems.Add(Me.SelectedGroup.ActivateableItems(i))
                            Next i

                            ' In navigation pane style the keyboard order is the selected group's
                            ' items first, then the groups, then the quick customize button. If
                            ' there is no selected group the list stays empty.
                            For i As Integer = 0 To Me.VisibleGroups.Count - 1
                                Me._activateableGroupsAndItems.Add(Me.ActivateableGroups(i))
                            Next i

                            ' Add quick customize button to ActivateableGroupsAndItems collection so that keyboard
                            ' navigation works with quick customize button.
                            Dim quickCustomizeButtonUIElement As NavigationOverflowQuickCustomizeButtonUIElement = Me.NavigationOverflowQuickCustomizeButtonUIElement
                            If Not quickCustomizeButtonUIElement Is Nothing Then
                                Me._activateableGroupsAndItems.Add(quickCustomizeButtonUIElement)
                            End If
                        End If
                    Else

                        ' In every other style each visible group is followed directly by its
                        ' activateable items. The group itself is added only when IsActivateable,
                        ' but its items are added either way.
                        For i As Integer = 0 To Me.VisibleGroups.Count - 1
                            Dim group As UltraExplorerBarGroup = Me.VisibleGroups(i)

                            If group.IsActivateable Then
                                Me._activateableGroupsAndItems.Add(group)
                            End If

                            Dim activateableItems As ItemArrayList = group.ActivateableItems

                            For j As Integer = 0 To activateableItems.Count - 1
                                Dim item As UltraExplorerBarItem = activateableItems(j)
                                Me._activateableGroupsAndItems.Add(item)
                            Next j
                        Next i
                    End If
                End If

                Return Me._activateableGroupsAndItems
            End Get
        End Property

        Friend Property ActivateableGroupsAndItemsDirty() As Boolean
            Get
                Return Me._activateableGroupsAndItemsDirty
            End Get
            Set(ByVal Value As Boolean)
                Me._activateableGroupsAndItemsDirty = Value
            End Set
        End Property


        Friend Property ActivateableItemsVersion() As Integer
            Get
                Return Me._activateableItemsVersion
            End Get
            Set(ByVal Value As Integer)
                Me._activateableItemsVersion = Value
            End Set
        End Property

        Friend Property AllContainerControlsNeedRefresh() As Boolean
            Get
                Return Me._allContainerControlsNeedRefresh
            End Get
            Set(ByVal Value As Boolean)
                Me._allContainerControlsNeedRefresh = Value
            End Set
        End Property

        Friend ReadOnly Property AnimationStageBefore() As AnimationStage
            Get
                Return Me._animationStageBefore
            End Get
        End Property

        Friend ReadOnly Property AnimationStageAfter() As AnimationStage
            Get
                Return Me._animationStageAfter
            End Get
        End Property

        Friend ReadOnly Property ColumnCountResolved() As Integer
            Get
                ' Only ExplorerBar style honours ColumnCount; every other style lays out a single
                ' column.
                If Me.IsExplorerBarStyle Then
                    Return Me.ColumnCount
                Else
                    Return 1
                End If
            End Get
        End Property

        Friend ReadOnly Property ContextMenuManager() As ContextMenuManager
            Get
                If Me._contextMenuManager Is Nothing Then
                    Me._contextMenuManager = New ContextMenuManager(Me)
                End If

                Return Me._contextMenuManager
            End Get
        End Property

        Friend ReadOnly Property CurrentStyleSupportsExpandableGroups() As Boolean
            Get
                Return Me.IsExplorerBarStyle OrElse Me.IsVisualStudio2005ToolboxStyle
            End Get
        End Property

        Friend ReadOnly Property CurrentStyleSupportsScrollableGroups() As Boolean
            Get
                Return Me.IsExplorerBarStyle OrElse Me.IsVisualStudio2005ToolboxStyle
            End Get
        End Property


        Friend ReadOnly Property DefaultEditor() As EmbeddableEditorBase
            Get
                ' A single EditorWithText is created lazily and shared by every caller.
                If Me.defaultEmbeddableEditor Is Nothing Then
                    Me.defaultEmbeddableEditor = New EditorWithText()
                End If

                Return Me.defaultEmbeddableEditor
            End Get
        End Property

        Friend ReadOnly Property DefaultNavigationOverflowButtonImage() As System.Drawing.Image
            Get
                If Me._defaultNavigationOverflowButtonImage Is Nothing Then
                    Dim stream As System.IO.Stream

                    ' The image is loaded once and cached. If the resource is missing, Nothing is
                    ' returned and the lookup is retried on every read.
                    stream = GetType(UltraExplorerBar).Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "DefaultNavigationOverflowButtonImage.ico")

                    If Not stream Is Nothing Then
                        ' Image.FromStream needs the stream to stay open for the image's lifetime,
                        ' so the stream must not be closed while the image is in use.
                        Me._defaultNavigationOverflowButtonImage = System.Drawing.Image.FromStream(stream)
                    End If
                End If

                Return Me._defaultNavigationOverflowButtonImage
            End Get
        End Property

        ' This is a convenience property for editing items that belong to groups.
        Friend ReadOnly Property DesignerHost() As IDesignerHost
            Get
                ' GetService returns Nothing when the control is not sited, so this is Nothing
                ' outside a designer.
                Return TryCast(Me.GetService(GetType(IDesignerHost)), IDesignerHost)
            End Get
        End Property

        Friend ReadOnly Property DraggingSplitterBar() As Boolean
            Get
                Return Me._draggingSplitterBar
            End Get
        End Property


        Friend ReadOnly Property ExpansionButtonImage() As System.Drawing.Image
            Get
                If Me._expansionButtonImage Is Nothing Then
                    Dim stream As System.IO.Stream

                    stream = GetType(UltraExplorerBar).Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "ExpansionButton.bmp")

                    If Not stream Is Nothing Then
                        Me._expansionButtonImage = System.Drawing.Image.FromStream(stream)
                    End If
                End If

                Return Me._expansionButtonImage
            End Get
        End Property

        Friend ReadOnly Property ExpansionButtonImageRotated() As System.Drawing.Image
            Get
                If Me._expansionButtonImageRotated Is Nothing Then
                    Dim baseImage As System.Drawing.Image = Me.ExpansionButtonImage

                    If Not baseImage Is Nothing Then
                        ' The image is copied first so the cached base image is not flipped.
                        ' FlipXY on both axes is a 180-degree rotation.
                        Dim b As New System.Drawing.Bitmap(baseImage)
                        b.RotateFlip(RotateFlipType.RotateNoneFlipXY)
                        Me._expansionButtonImageRotated = b
                    End If
                End If

                Return Me._expansionButtonImageRotated
            End Get
        End Property

        Friend ReadOnly Property ExpansionIndicatorCollapsedImage() As System.Drawing.Image
            Get
                If Me._expansionIndicatorCollapsedImage Is Nothing Then
                    Dim stream As System.IO.Stream

                    stream = GetType(UltraExplorerBar).Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "ExpansionIndicator_Collapsed.bmp")

                    If Not stream Is Nothing Then
                        Me._expansionIndicatorCollapsedImage = System.Drawing.Image.FromStream(stream)
                    End If
                End If

                Return Me._expansionIndicatorCollapsedImage
            End Get
        End Property

        Friend ReadOnly Property ExpansionIndicatorExpandedImage() As System.Drawing.Image
            Get
                If Me._expansionIndicatorExpandedImage Is Nothing Then
                    Dim stream As System.IO.Stream

                    stream = GetType(UltraExplorerBar).Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "ExpansionIndicator_Expanded.bmp")

                    If Not stream Is Nothing Then
                        Me._expansionIndicatorExpandedImage = System.Drawing.Image.FromStream(stream)
                    End If
                End If

                Return Me._expansionIndicatorExpandedImage
            End Get
        End Property

        Friend ReadOnly Property GroupAreaRect() As Rectangle
            Get
                Dim r As Rectangle = Me.ControlUIElement.RectInsideBorders

                ' The scrollbar width is taken out before the margins. For example, 200 pixels
                ' inside the borders with a 17-pixel scrollbar leaves 183 before margins.
                If Me.NeedScrollBar Then
                    r.Width -= Me.ScrollBarWidth
                End If

                Return UltraExplorerBarUtility.RectMinusMargins(r, Me.MarginsResolved)
            End Get
        End Property

        Friend Property IgnoreContainerControlRemoval() As Boolean
            Get
                Return Me._ignoreContainerControlRemoval
            End Get
            Set(ByVal Value As Boolean)
                Me._ignoreContainerControlRemoval = Value
            End Set
        End Property

        Friend ReadOnly Property IsInitializing() As Boolean
            Get
                Return Me._isInitializing
            End Get
        End Property

        Friend ReadOnly Property IsDeserializing() As Boolean
            Get
                Return Me._isDeserializing
            End Get
        End Property

        Friend ReadOnly Property IsDesignMode() As Boolean
            Get
                Return Me.DesignMode
            End Get
        End Property

        Friend ReadOnly Property IsDisplayingDesignerDialog() As Boolean
            Get
                Return Me._isDisplayingDesignerDialog
            End Get
        End Property

        Friend ReadOnly Property IsExplorerBarStyle() As Boolean
            Get
                Return Me.Style = UltraExplorerBarStyle.ExplorerBar
            End Get
        End Property

        Friend ReadOnly Property IsGroupScrollingRequired() As Boolean
            Get

                ' Only height matters here, so the scrollbar width is not subtracted. For example,
                ' a scroll height of 500 against 400 usable pixels means scrolling is needed.
                ' Styles without scrollable groups always return False.
                If Me.CurrentStyleSupportsScrollableGroups Then
                    Dim r As Rectangle
                    r = UltraExplorerBarUtility.RectMinusMargins(Me.ControlUIElement.RectInsideBorders, Me.MarginsResolved)
                    Return Me.VisibleGroupsManager.ScrollHeight > r.Height
                End If

                Return False
            End Get
        End Property

        Friend ReadOnly Property IsInEditMode() As Boolean
            Get

                ' If the ActiveGroup is in edit mode the IsInEditMode property should return true.
                If Not Me.ActiveGroup Is Nothing AndAlso ActiveGroup.IsInEditMode Then
                    Return True
                End If

                If Not Me.ActiveItem Is Nothing AndAlso Me.ActiveItem.IsInEditMode Then
                    Return True
                End If

                Return False
            End Get
        End Property

        Friend ReadOnly Property IsActiveItemInEditMode() As Boolean
            Get
                Return Not Me.ActiveItem Is Nothing AndAlso Me.ActiveItem.IsInEditMode
            End Get
        End Property

        Friend ReadOnly Property IsActiveGroupInEditMode() As Boolean
            Get
                Return Not Me.ActiveGroup Is Nothing AndAlso Me.ActiveGroup.IsInEditMode
            End Get
        End Property

        Friend ReadOnly Property ElementBeingEdited() As EmbeddableUIElementBase
            Get
                Dim retElemBeingEdited As EmbeddableUIElementBase = Nothing

                ' Item edit mode takes precedence over group edit mode. If the item has no
                ' UIElement, Nothing is returned even though the item is in edit mode.
                If Me.IsActiveItemInEditMode Then
                    Dim item As UltraExplorerBarItem = Me.ActiveItem

                    If Not item.UIElement Is Nothing Then
                        retElemBeingEdited = item.SettingsResolved.Editor.ElementBeingEdited
                    End If

                ElseIf Me.IsActiveGroupInEditMode Then
                    Dim groupElement As GroupUIElement = UltraExplorerBarUtility.GetGroupUIElement(Me.ActiveGroup)
                    ' Without a group element Nothing is returned, even though the group reports
                    ' edit mode.
                    If Not groupElement Is Nothing Then
                        retElemBeingEdited = Me.ActiveGroup.SettingsResolved.Editor.ElementBeingEdited
                    End If
                End If

                Return retElemBeingEdited
            End Get
        End Property

        Friend ReadOnly Property IsToolboxStyle() As Boolean
            Get
                Return Me.Style = UltraExplorerBarStyle.Toolbox
            End Get
        End Property


        Friend ReadOnly Property IsListbarStyle() As Boolean
            Get
                Return Me.Style = UltraExplorerBarStyle.Listbar
            End Get
        End Property

        Friend ReadOnly Property IsVisualStudio2005ToolboxStyle() As Boolean
            Get
                Return Me.Style = UltraExplorerBarStyle.VisualStudio2005Toolbox
            End Get
        End Property

        Friend ReadOnly Property IsMultiColumn() As Boolean
            Get
                ' This reads the field directly and requires more than one column in ExplorerBar
                ' style.
                Return Me.IsExplorerBarStyle AndAlso Me._columnCount > 1
            End Get
        End Property

        Friend Property IsQuickCustomizeButtonActive() As Boolean
            Get
                Return Me._isQuickCustomizeButtonActive
            End Get
            Set(ByVal Value As Boolean)
                Me._isQuickCustomizeButtonActive = Value

                ' Only the backing fields are cleared, not the ActiveGroup or ActiveItem
                ' properties, so nothing that those property setters would do happens here.
                ' Setting the value back to False does not restore the old group or item.
                If Value = True Then
                    ' Must reset these variables, so that we know that the active
                    ' group and item are not being "held onto" for serialization
                    ' purposes.
                    '
                    Me._activeGroup = Nothing
                    Me._activeItem = Nothing
                End If

                ' The elements are redrawn and accessibility clients notified on every assignment,
                ' even when the value has not changed.
                Me.ControlUIElement.DirtyChildElements()

                Me.AccessibilityNotifyClientsInternal(System.Windows.Forms.AccessibleEvents.Focus, Me.GetQuickCustomizeAccessibleIndex())
            End Set
        End Property

        Friend ReadOnly Property IsOutlookNavigationPaneStyle() As Boolean
            Get
                Return Me.Style = UltraExplorerBarStyle.OutlookNavigationPane
            End Get
        End Property


        Friend ReadOnly Property IsViewStyleExplorerBar() As Boolean
            Get
                Return Me.ViewStyleResolved = UltraExplorerBarViewStyle.XPExplorerBar
            End Get
        End Property

        Friend ReadOnly Property IsViewStyleOffice2000() As Boolean
            Get
                Return Me.ViewStyleResolved = UltraExplorerBarViewStyle.Office2000
            End Get
        End Property

        Friend ReadOnly Property IsViewStyleOffice2003() As Boolean
            Get
                Return Me.ViewStyleResolved = UltraExplorerBarViewStyle.Office2003
            End Get
        End Property

        Friend ReadOnly Property IsViewStyleVisualStudio2005() As Boolean
            Get
                Return Me.ViewStyleResolved = UltraExplorerBarViewStyle.VisualStudio2005
            End Get
        End Property

        Friend ReadOnly Property IsViewStyleXP() As Boolean
            Get
                Return Me.ViewStyleResolved = UltraExplorerBarViewStyle.XP
            End Get
        End Property

        Friend ReadOnly Property ItemHeightVersion() As UInteger
            Get
                Return Me._itemHeightVersion
            End Get
        End Property

        Friend Property ItemPositionsVersion() As Integer
            Get
                Return Me._itemPositionsVersion
            End Get
            Set(ByVal Value As Integer)
                Me._itemPositionsVersion = Value
            End Set
        End Property

        Friend ReadOnly Property ItemSortVersion() As Integer
            Get
                Return Me._itemSortVersion
            End Get
        End Property

        Friend ReadOnly Property LastGroupToReceiveMouseDown() As UltraExplorerBarGroup
            Get
                ' Returns Nothing when the last mouse-down went to an item rather than a group.
                Return TryCast(Me.lastGroupOrItemToReceiveMouseDown, UltraExplorerBarGroup)
            End Get
        End Property


        Friend ReadOnly Property Metrics() As Metrics
            Get
                If Me._metrics Is Nothing Then
                    ' Metrics are created on first use and kept. Changes of style or view style
                    ' reset their cached values instead of replacing them.
                    Me._metrics = New Metrics(Me)
                End If

                Return Me._metrics
            End Get
        End Property

        Friend ReadOnly Property NavigationAreaUIElement() As NavigationAreaUIElement
            Get
                Dim groupArea As GroupAreaUIElement
                ' The search goes through the group area first. Before the elements exist, this
                ' returns Nothing.
                groupArea = TryCast(Me.ControlUIElement.GetDescendant(GetType(GroupAreaUIElement)), GroupAreaUIElement)

                If Not groupArea Is Nothing Then
                    Return TryCast(groupArea.GetDescendant(GetType(NavigationAreaUIElement)), NavigationAreaUIElement)
                End If

                Return Nothing
            End Get
        End Property


        Friend ReadOnly Property NavigationOverflowQuickCustomizeImage() As System.Drawing.Image
            Get
                If Me._navigationOverflowQuickCustomizeImage Is Nothing Then
                    Dim stream As System.IO.Stream

                    stream = GetType(UltraExplorerBar).Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "NavigationOverflowQuickCustomize.ico")

                    If Not stream Is Nothing Then
                        Me._navigationOverflowQuickCustomizeImage = System.Drawing.Image.FromStream(stream)
                    End If
                End If

                Return Me._navigationOverflowQuickCustomizeImage
            End Get
        End Property

        Friend ReadOnly Property NavigationSplitterBarUIElement() As NavigationSplitterBarUIElement
            Get
                Dim groupArea As GroupAreaUIElement
                ' Like NavigationAreaUIElement, this returns Nothing until the group area element
                ' exists.
                groupArea = TryCast(Me.ControlUIElement.GetDescendant(GetType(GroupAreaUIElement)), GroupAreaUIElement)

                If Not groupArea Is Nothing Then
                    Return TryCast(groupArea.GetDescendant(GetType(NavigationSplitterBarUIElement)), NavigationSplitterBarUIElement)
                End If

                Return Nothing
            End Get
        End Property


#End Region ' Private/Internal Methods related to the UltraExplorerBar


#End Region 'Methods (both Public and Private)

#End Region ' Properties, Methods, Events

    End Class

#End Region ' UltraExplorerBar Class

End Namespace
